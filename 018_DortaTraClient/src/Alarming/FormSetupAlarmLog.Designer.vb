Namespace Alarming
Partial Class FormSetupAlarmLog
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormSetupAlarmLog))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpTimeRange = New System.Windows.Forms.GroupBox()
        Me.dtpStaticEndTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpStaticEndDate = New System.Windows.Forms.DateTimePicker()
        Me.lblStaticEnd = New System.Windows.Forms.Label()
        Me.dtpStaticStartTime = New System.Windows.Forms.DateTimePicker()
        Me.dtpStaticStartDate = New System.Windows.Forms.DateTimePicker()
        Me.lblStaticStart = New System.Windows.Forms.Label()
        Me.dtpRollingTime = New System.Windows.Forms.DateTimePicker()
        Me.lblRollingTime = New System.Windows.Forms.Label()
        Me.cmbRollingDays = New System.Windows.Forms.ComboBox()
        Me.lblRollingDays = New System.Windows.Forms.Label()
        Me.radStatic = New System.Windows.Forms.RadioButton()
        Me.radRolling = New System.Windows.Forms.RadioButton()
        Me.m_fontController = New Bribelio.WinForms.FontController(Me.components)
        Me.grpTimeRange.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.btnCancel, "btnCancel")
        Me.btnCancel.Name = "btnCancel"
        '
        'btnOK
        '
        resources.ApplyResources(Me.btnOK, "btnOK")
        Me.btnOK.Name = "btnOK"
        '
        'grpTimeRange
        '
        Me.grpTimeRange.Controls.Add(Me.dtpStaticEndTime)
        Me.grpTimeRange.Controls.Add(Me.dtpStaticEndDate)
        Me.grpTimeRange.Controls.Add(Me.lblStaticEnd)
        Me.grpTimeRange.Controls.Add(Me.dtpStaticStartTime)
        Me.grpTimeRange.Controls.Add(Me.dtpStaticStartDate)
        Me.grpTimeRange.Controls.Add(Me.lblStaticStart)
        Me.grpTimeRange.Controls.Add(Me.dtpRollingTime)
        Me.grpTimeRange.Controls.Add(Me.lblRollingTime)
        Me.grpTimeRange.Controls.Add(Me.cmbRollingDays)
        Me.grpTimeRange.Controls.Add(Me.lblRollingDays)
        Me.grpTimeRange.Controls.Add(Me.radStatic)
        Me.grpTimeRange.Controls.Add(Me.radRolling)
        resources.ApplyResources(Me.grpTimeRange, "grpTimeRange")
        Me.grpTimeRange.Name = "grpTimeRange"
        Me.grpTimeRange.TabStop = False
        '
        'dtpStaticEndTime
        '
        resources.ApplyResources(Me.dtpStaticEndTime, "dtpStaticEndTime")
        Me.dtpStaticEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStaticEndTime.Name = "dtpStaticEndTime"
        Me.dtpStaticEndTime.ShowUpDown = True
        '
        'dtpStaticEndDate
        '
        resources.ApplyResources(Me.dtpStaticEndDate, "dtpStaticEndDate")
        Me.dtpStaticEndDate.Name = "dtpStaticEndDate"
        '
        'lblStaticEnd
        '
        resources.ApplyResources(Me.lblStaticEnd, "lblStaticEnd")
        Me.lblStaticEnd.Name = "lblStaticEnd"
        '
        'dtpStaticStartTime
        '
        resources.ApplyResources(Me.dtpStaticStartTime, "dtpStaticStartTime")
        Me.dtpStaticStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStaticStartTime.Name = "dtpStaticStartTime"
        Me.dtpStaticStartTime.ShowUpDown = True
        '
        'dtpStaticStartDate
        '
        resources.ApplyResources(Me.dtpStaticStartDate, "dtpStaticStartDate")
        Me.dtpStaticStartDate.Name = "dtpStaticStartDate"
        '
        'lblStaticStart
        '
        resources.ApplyResources(Me.lblStaticStart, "lblStaticStart")
        Me.lblStaticStart.Name = "lblStaticStart"
        '
        'dtpRollingTime
        '
        resources.ApplyResources(Me.dtpRollingTime, "dtpRollingTime")
        Me.dtpRollingTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpRollingTime.Name = "dtpRollingTime"
        Me.dtpRollingTime.ShowUpDown = True
        '
        'lblRollingTime
        '
        resources.ApplyResources(Me.lblRollingTime, "lblRollingTime")
        Me.lblRollingTime.Name = "lblRollingTime"
        '
        'cmbRollingDays
        '
        Me.cmbRollingDays.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        resources.ApplyResources(Me.cmbRollingDays, "cmbRollingDays")
        Me.cmbRollingDays.Name = "cmbRollingDays"
        '
        'lblRollingDays
        '
        resources.ApplyResources(Me.lblRollingDays, "lblRollingDays")
        Me.lblRollingDays.Name = "lblRollingDays"
        '
        'radStatic
        '
        resources.ApplyResources(Me.radStatic, "radStatic")
        Me.radStatic.Name = "radStatic"
        '
        'radRolling
        '
        Me.radRolling.Checked = True
        resources.ApplyResources(Me.radRolling, "radRolling")
        Me.radRolling.Name = "radRolling"
        Me.radRolling.TabStop = True
        '
        'm_fontController
        '
        Me.m_fontController.Target = Me
        '
        'FormSetupAlarmLog
        '
        Me.AcceptButton = Me.btnOK
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.CancelButton = Me.btnCancel
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpTimeRange)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormSetupAlarmLog"
        Me.ShowInTaskbar = False
        Me.grpTimeRange.ResumeLayout(False)
        Me.grpTimeRange.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents grpTimeRange As GroupBox
    Friend WithEvents dtpStaticEndTime As DateTimePicker
    Friend WithEvents dtpStaticEndDate As DateTimePicker
    Friend WithEvents lblStaticEnd As Label
    Friend WithEvents dtpStaticStartTime As DateTimePicker
    Friend WithEvents dtpStaticStartDate As DateTimePicker
    Friend WithEvents lblStaticStart As Label
    Friend WithEvents dtpRollingTime As DateTimePicker
    Friend WithEvents lblRollingTime As Label
    Friend WithEvents cmbRollingDays As ComboBox
    Friend WithEvents lblRollingDays As Label
    Friend WithEvents radStatic As RadioButton
    Friend WithEvents m_fontController As Bribelio.WinForms.FontController
    Friend WithEvents radRolling As RadioButton
End Class
End Namespace
