Namespace DataCollection.RealTime
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetupDriverLorledorManifoldController
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupDriverLorledorManifoldController))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpPositions = New System.Windows.Forms.GroupBox()
        Me.lstPositions = New System.Windows.Forms.ListView()
        Me.clmPosition = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.clmLocation = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.btnSetLocation = New System.Windows.Forms.Button()
        Me.lblPositionInfo = New System.Windows.Forms.Label()
        Me.grpInfo = New System.Windows.Forms.GroupBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.grpPositions.SuspendLayout()
        Me.grpInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Name = "btnCancel"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'grpPositions
        '
        resources.ApplyResources(Me.grpPositions, "grpPositions")
        Me.grpPositions.Controls.Add(Me.lstPositions)
        Me.grpPositions.Controls.Add(Me.btnSetLocation)
        Me.grpPositions.Controls.Add(Me.lblPositionInfo)
        Me.grpPositions.Name = "grpPositions"
        Me.grpPositions.TabStop = False
        '
        'lstPositions
        '
        resources.ApplyResources(Me.lstPositions, "lstPositions")
        Me.lstPositions.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmPosition, Me.clmLocation})
        Me.lstPositions.FullRowSelect = True
        Me.lstPositions.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstPositions.HideSelection = False
        Me.lstPositions.MultiSelect = False
        Me.lstPositions.Name = "lstPositions"
        Me.lstPositions.UseCompatibleStateImageBehavior = False
        Me.lstPositions.View = System.Windows.Forms.View.Details
        '
        'clmPosition
        '
        resources.ApplyResources(Me.clmPosition, "clmPosition")
        '
        'clmLocation
        '
        resources.ApplyResources(Me.clmLocation, "clmLocation")
        '
        'btnSetLocation
        '
        resources.ApplyResources(Me.btnSetLocation, "btnSetLocation")
        Me.btnSetLocation.Name = "btnSetLocation"
        '
        'lblPositionInfo
        '
        resources.ApplyResources(Me.lblPositionInfo, "lblPositionInfo")
        Me.lblPositionInfo.Name = "lblPositionInfo"
        '
        'grpInfo
        '
        resources.ApplyResources(Me.grpInfo, "grpInfo")
        Me.grpInfo.Controls.Add(Me.lblInfo)
        Me.grpInfo.Name = "grpInfo"
        Me.grpInfo.TabStop = False
        '
        'lblInfo
        '
        resources.ApplyResources(Me.lblInfo, "lblInfo")
        Me.lblInfo.Name = "lblInfo"
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupDriverLorledorManifoldController
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpPositions)
        Me.Controls.Add(Me.grpInfo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupDriverLorledorManifoldController"
        Me.ShowInTaskbar = False
        Me.grpPositions.ResumeLayout(False)
        Me.grpPositions.PerformLayout()
        Me.grpInfo.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents grpPositions As System.Windows.Forms.GroupBox
    Friend WithEvents lstPositions As System.Windows.Forms.ListView
    Friend WithEvents btnSetLocation As System.Windows.Forms.Button
    Friend WithEvents lblPositionInfo As System.Windows.Forms.Label
    Friend WithEvents clmPosition As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmLocation As System.Windows.Forms.ColumnHeader
    Friend WithEvents grpInfo As System.Windows.Forms.GroupBox
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents lblInfo As System.Windows.Forms.Label
End Class
End Namespace
