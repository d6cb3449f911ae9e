Namespace Locations
Partial Public Class FormSelectLocation
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lstLocations As System.Windows.Forms.ListView
    Friend WithEvents clmNumber As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmNameLong As System.Windows.Forms.ColumnHeader
    Friend WithEvents m_listViewExtender As Bribelio.WinForms.ListViewExtender
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents chkBoxShowLocations As System.Windows.Forms.CheckBox
    Friend WithEvents clmAssigned As ColumnHeader
    Friend WithEvents btnCancel As Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSelectLocation))
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.lstLocations = New System.Windows.Forms.ListView()
        Me.clmNumber = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmNameLong = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.m_listViewExtender = New Bribelio.WinForms.ListViewExtender(Me.components)
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.chkBoxShowLocations = New System.Windows.Forms.CheckBox()
        Me.clmAssigned = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = Global.System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'lstLocations
        '
        resources.ApplyResources(Me.lstLocations, "lstLocations")
        Me.lstLocations.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmNumber, Me.clmNameLong, Me.clmAssigned})
        Me.lstLocations.FullRowSelect = True
        Me.lstLocations.HideSelection = False
        Me.lstLocations.MultiSelect = False
        Me.lstLocations.Name = "lstLocations"
        Me.lstLocations.UseCompatibleStateImageBehavior = False
        Me.lstLocations.View = System.Windows.Forms.View.Details
        '
        'clmNumber
        '
        resources.ApplyResources(Me.clmNumber, "clmNumber")
        '
        'clmNameLong
        '
        resources.ApplyResources(Me.clmNameLong, "clmNameLong")
        '
        'm_listViewExtender
        '
        Me.m_listViewExtender.ListView = Me.lstLocations
        Me.m_listViewExtender.SortOrder = Global.System.Windows.Forms.SortOrder.None
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'chkBoxShowLocations
        '
        resources.ApplyResources(Me.chkBoxShowLocations, "chkBoxShowLocations")
        Me.chkBoxShowLocations.Name = "chkBoxShowLocations"
        Me.chkBoxShowLocations.UseVisualStyleBackColor = True
        '
        'clmAssigned
        '
        resources.ApplyResources(Me.clmAssigned, "clmAssigned")
        '
        'FormSelectLocation
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.chkBoxShowLocations)
        Me.Controls.Add(Me.lstLocations)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSelectLocation"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
