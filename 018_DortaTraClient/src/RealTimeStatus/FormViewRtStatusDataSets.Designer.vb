Namespace RealTimeStatus
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormViewRtStatusDataSets
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewRtStatusDataSets))
        Me.lblViewMode = New System.Windows.Forms.Label()
        Me.cmbViewMode = New System.Windows.Forms.ComboBox()
        Me.timUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.lstStatus = New System.Windows.Forms.ListView()
        Me.clmName = New System.Windows.Forms.ColumnHeader()
        Me.clmAlarmStatus = New System.Windows.Forms.ColumnHeader()
        Me.clmValue = New System.Windows.Forms.ColumnHeader()
        Me.clmUnits = New System.Windows.Forms.ColumnHeader()
        Me.clmDateTime = New System.Windows.Forms.ColumnHeader()
        Me.clmSampleStatus = New System.Windows.Forms.ColumnHeader()
        Me.pnlView = New System.Windows.Forms.Panel()
        Me.canvasStatus = New UMD.HCIL.Piccolo.PCanvas()
        Me.pnlView.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblViewMode
        '
        resources.ApplyResources(Me.lblViewMode, "lblViewMode")
        Me.lblViewMode.Name = "lblViewMode"
        '
        'cmbViewMode
        '
        resources.ApplyResources(Me.cmbViewMode, "cmbViewMode")
        Me.cmbViewMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbViewMode.Name = "cmbViewMode"
        '
        'timUpdate
        '
        Me.timUpdate.Interval = 1000
        '
        'lstStatus
        '
        Me.lstStatus.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmName, Me.clmAlarmStatus, Me.clmValue, Me.clmUnits, Me.clmDateTime, Me.clmSampleStatus})
        Me.lstStatus.FullRowSelect = True
        resources.ApplyResources(Me.lstStatus, "lstStatus")
        Me.lstStatus.MultiSelect = False
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstStatus.UseCompatibleStateImageBehavior = False
        Me.lstStatus.View = System.Windows.Forms.View.Details
        '
        'clmName
        '
        resources.ApplyResources(Me.clmName, "clmName")
        '
        'clmAlarmStatus
        '
        resources.ApplyResources(Me.clmAlarmStatus, "clmAlarmStatus")
        '
        'clmValue
        '
        resources.ApplyResources(Me.clmValue, "clmValue")
        '
        'clmUnits
        '
        resources.ApplyResources(Me.clmUnits, "clmUnits")
        '
        'clmDateTime
        '
        resources.ApplyResources(Me.clmDateTime, "clmDateTime")
        '
        'clmSampleStatus
        '
        resources.ApplyResources(Me.clmSampleStatus, "clmSampleStatus")
        '
        'pnlView
        '
        resources.ApplyResources(Me.pnlView, "pnlView")
        Me.pnlView.Controls.Add(Me.canvasStatus)
        Me.pnlView.Controls.Add(Me.lstStatus)
        Me.pnlView.Name = "pnlView"
        '
        'canvasStatus
        '
        Me.canvasStatus.AllowDrop = True
        Me.canvasStatus.BackColor = System.Drawing.Color.White
        Me.canvasStatus.GridFitText = False
        resources.ApplyResources(Me.canvasStatus, "canvasStatus")
        Me.canvasStatus.Name = "canvasStatus"
        Me.canvasStatus.RegionManagement = True
        '
        'FormViewRtStatusDataSets
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlView)
        Me.Controls.Add(Me.cmbViewMode)
        Me.Controls.Add(Me.lblViewMode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewRtStatusDataSets"
        Me.ShowInTaskbar = False
        Me.pnlView.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblViewMode As Label
    Friend WithEvents cmbViewMode As ComboBox
    Friend WithEvents timUpdate As Timer
    Friend WithEvents lstStatus As ListView
    Friend WithEvents clmName As ColumnHeader
    Friend WithEvents clmAlarmStatus As ColumnHeader
    Friend WithEvents clmValue As ColumnHeader
    Friend WithEvents clmUnits As ColumnHeader
    Friend WithEvents clmDateTime As ColumnHeader
    Friend WithEvents pnlView As Panel
    Friend WithEvents clmSampleStatus As ColumnHeader
    Friend WithEvents canvasStatus As UMD.HCIL.Piccolo.PCanvas
End Class
End Namespace
