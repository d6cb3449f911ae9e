Namespace DataSets
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSelectDataTypes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectDataTypes))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lstDataTypes = New System.Windows.Forms.ListView()
        Me.clmName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.ListViewExtender1 = New Bribelio.WinForms.ListViewExtender(Me.components)
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Name = "btnOK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lstDataTypes
        '
        resources.ApplyResources(Me.lstDataTypes, "lstDataTypes")
        Me.lstDataTypes.CheckBoxes = True
        Me.lstDataTypes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmName})
        Me.lstDataTypes.FullRowSelect = True
        Me.lstDataTypes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstDataTypes.HideSelection = False
        Me.lstDataTypes.Name = "lstDataTypes"
        Me.lstDataTypes.ShowGroups = False
        Me.lstDataTypes.UseCompatibleStateImageBehavior = False
        Me.lstDataTypes.View = System.Windows.Forms.View.Details
        '
        'lblInfo
        '
        Me.lblInfo.AutoEllipsis = True
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'ListViewExtender1
        '
        Me.ListViewExtender1.ListView = Me.lstDataTypes
        Me.ListViewExtender1.ShowShadedSortColumn = False
        Me.ListViewExtender1.ShowSortColumnArrow = False
        Me.ListViewExtender1.SortOrder = System.Windows.Forms.SortOrder.None
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSelectDataTypes
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lstDataTypes)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelectDataTypes"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lstDataTypes As System.Windows.Forms.ListView
    Friend WithEvents clmName As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblInfo As Label
    Friend WithEvents ListViewExtender1 As Bribelio.WinForms.ListViewExtender
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
End Class
End Namespace
