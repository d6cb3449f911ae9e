Namespace RealTimeStatus
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormViewRtStatusOptions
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

    Friend WithEvents lblOptionsHeader As Bribelio.WinForms.DividerLabel
    Friend WithEvents lnkRtStatusDataSets As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkAlarmLog As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkRtStatusAlarmGroups As Bribelio.WinForms.ImageLinkLabel
    Friend WithEvents lnkAlarmsUnacked As Bribelio.WinForms.ImageLinkLabel

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormViewRtStatusOptions))
        Me.lblOptionsHeader = New Bribelio.WinForms.DividerLabel()
        Me.lnkRtStatusDataSets = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAlarmLog = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkAlarmsUnacked = New Bribelio.WinForms.ImageLinkLabel()
        Me.lnkRtStatusAlarmGroups = New Bribelio.WinForms.ImageLinkLabel()
        Me.SuspendLayout()
        '
        'lblOptionsHeader
        '
        resources.ApplyResources(Me.lblOptionsHeader, "lblOptionsHeader")
        Me.lblOptionsHeader.Name = "lblOptionsHeader"
        '
        'lnkRtStatusDataSets
        '
        Me.lnkRtStatusDataSets.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkRtStatusDataSets.Image = Images.ViewRealTimeStatusDataSets_32x32
        resources.ApplyResources(Me.lnkRtStatusDataSets, "lnkRtStatusDataSets")
        Me.lnkRtStatusDataSets.Name = "lnkRtStatusDataSets"
        '
        'lnkAlarmLog
        '
        Me.lnkAlarmLog.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkAlarmLog.Image = Images.ViewAlarmLog_32x32
        resources.ApplyResources(Me.lnkAlarmLog, "lnkAlarmLog")
        Me.lnkAlarmLog.Name = "lnkAlarmLog"
        '
        'lnkAlarmsUnacked
        '
        Me.lnkAlarmsUnacked.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkAlarmsUnacked.Image = Images.ViewAlarmsUnacked_32x32
        resources.ApplyResources(Me.lnkAlarmsUnacked, "lnkAlarmsUnacked")
        Me.lnkAlarmsUnacked.Name = "lnkAlarmsUnacked"
        '
        'lnkRtStatusAlarmGroups
        '
        Me.lnkRtStatusAlarmGroups.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkRtStatusAlarmGroups.Image = Images.ViewRealTimeStatusAlarmGroups_32x32
        resources.ApplyResources(Me.lnkRtStatusAlarmGroups, "lnkRtStatusAlarmGroups")
        Me.lnkRtStatusAlarmGroups.Name = "lnkRtStatusAlarmGroups"
        '
        'FormViewRtStatusOptions
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ControlBox = False
        Me.Controls.Add(Me.lnkRtStatusAlarmGroups)
        Me.Controls.Add(Me.lnkAlarmsUnacked)
        Me.Controls.Add(Me.lnkAlarmLog)
        Me.Controls.Add(Me.lnkRtStatusDataSets)
        Me.Controls.Add(Me.lblOptionsHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormViewRtStatusOptions"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
