Namespace EventLog
Public Class FormSetupEventLog

	' Member Variables
	Dim m_cfgLog As Logging.ConfigLog = Nothing

	' Constants
	ReadOnly CultureShortDateFormat As String

	Public Sub New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Save the normal culture date/time format for days/months, etc.
		CultureShortDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
	End Sub

	' Event Handlers
	Private Sub FormSetupEventLog_Load(ByVal sender As System.Object,
									   ByVal e As System.EventArgs) Handles MyBase.Load

		' Validate the configuration is setup
		If Me.m_cfgLog Is Nothing Then
			' Without a configuration there is nothing to edit; Config must be set before the
			' dialog is shown.
			Me.DialogResult = DialogResult.Abort
			Exit Sub
		End If

		' Initialize radio buttons - set both here to avoid that one radio button "fires"
		' setting the value of the controls, then the other radio button clears everything again.
		Me.radRolling.Checked = Me.m_cfgLog.IsRolling
		Me.radStatic.Checked = Not Me.m_cfgLog.IsRolling
		' Assigning Checked the value it already has raises no CheckedChanged, so both handlers
		' are called directly to set the enabled state.
		Me.radRolling_CheckedChanged(Me, System.EventArgs.Empty)
		Me.radStatic_CheckedChanged(Me, System.EventArgs.Empty)

		' Set the rolling days list options
		Me.cmbRollingDays.BeginUpdate()
		Me.cmbRollingDays.Items.Clear()

		' Items are boxed Integers, so IndexOf matches the Integer Days value; a duration of more
		' than 7 days falls back to 0.
		For day As Integer = 0 To 7
			Me.cmbRollingDays.Items.Add(day)
		Next

		' Get the index of the "days" from the item out.
		Dim indx As Integer = Me.cmbRollingDays.Items.IndexOf(Me.m_cfgLog.RollingDuration.Days)

		' Set a default of 0
		If indx < 0 Then indx = 0

		Me.cmbRollingDays.SelectedIndex = indx
		Me.cmbRollingDays.EndUpdate()

		' Initialize rolling hours/minutes.
		Me.dtpRollingTime.MinDate = New System.DateTime(2000, 1, 1, 0, 0, 0)
		' The picker holds hours, minutes and seconds on the fixed date 2000-01-01; OK subtracts
		' that date to get the span. Min and Max must be set before Value, which must fall inside
		' them.
		Me.dtpRollingTime.MaxDate = New System.DateTime(2000, 1, 1, 23, 59, 59)
		Me.dtpRollingTime.Value = New System.DateTime(2000, 1, 1, Me.m_cfgLog.RollingDuration.Hours,
													  Me.m_cfgLog.RollingDuration.Minutes,
													  Me.m_cfgLog.RollingDuration.Seconds)

		' Initialize Static start/end dates
		Me.dtpStaticStartDate.Format = DateTimePickerFormat.Custom
		Me.dtpStaticStartDate.CustomFormat = Me.CultureShortDateFormat
		' Date and time are split over two pickers; OK adds the time picker's offset from
		' 2000-01-01 back onto the date.
		Me.dtpStaticStartDate.Value = New System.DateTime(Me.m_cfgLog.StartTime.Year, Me.m_cfgLog.StartTime.Month, Me.m_cfgLog.StartTime.Day)
		Me.dtpStaticStartTime.Value = New System.DateTime(2000, 1, 1, Me.m_cfgLog.StartTime.Hour, Me.m_cfgLog.StartTime.Minute, Me.m_cfgLog.StartTime.Second)

		Me.dtpStaticEndDate.Format = DateTimePickerFormat.Custom
		Me.dtpStaticEndDate.CustomFormat = Me.CultureShortDateFormat
		Me.dtpStaticEndDate.Value = New System.DateTime(Me.m_cfgLog.EndTime.Year, Me.m_cfgLog.EndTime.Month, Me.m_cfgLog.EndTime.Day)
		Me.dtpStaticEndTime.Value = New System.DateTime(2000, 1, 1, Me.m_cfgLog.EndTime.Hour, Me.m_cfgLog.EndTime.Minute, Me.m_cfgLog.EndTime.Second)

	End Sub

	Private Sub radRolling_CheckedChanged(ByVal sender As System.Object,
										  ByVal e As System.EventArgs) Handles radRolling.CheckedChanged

		' Determine how the controls should be enabled.
		Dim fEnabled As Boolean = Me.radRolling.Checked

		Me.cmbRollingDays.Enabled = fEnabled
		Me.dtpRollingTime.Enabled = fEnabled

	End Sub

	Private Sub radStatic_CheckedChanged(ByVal sender As System.Object,
										 ByVal e As System.EventArgs) Handles radStatic.CheckedChanged

		' Determine how the controls should be enabled.
		Dim fEnabled As Boolean = Me.radStatic.Checked

		Me.dtpStaticStartDate.Enabled = fEnabled
		Me.dtpStaticStartTime.Enabled = fEnabled
		Me.dtpStaticEndDate.Enabled = fEnabled
		Me.dtpStaticEndTime.Enabled = fEnabled

	End Sub

	''' <summary>
	''' The form stays open until every check passes.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As System.Object,
							ByVal e As System.EventArgs) Handles btnOK.Click

		' Set the dialog result to none until we succeed in OK-ing.
		Me.DialogResult = DialogResult.None

		' Move the focus to the OK button.
		Me.btnOK.Focus()

		' Did they choose Rolling or a static date duration?
		Dim fRolling As Boolean = Me.radRolling.Checked

		' Initialize Rolling options
		Dim dtpSpanRollingDuration = Me.dtpRollingTime.Value.Subtract(New System.DateTime(2000, 1, 1))
		' Example: 2 selected days and 05:30:00 in the picker give a duration of 2.05:30:00.
		If Me.cmbRollingDays.SelectedItem IsNot Nothing Then
			Dim wholeDays As Integer = CType(Me.cmbRollingDays.SelectedItem, Integer)
			dtpSpanRollingDuration = dtpSpanRollingDuration.Add(New System.TimeSpan(wholeDays, 0, 0, 0))
		End If

		' Initialize Static options
		Dim dtStaticStartTime As DateTime = Me.dtpStaticStartDate.Value
		dtStaticStartTime =
		dtStaticStartTime.Add(Me.dtpStaticStartTime.Value.Subtract(New System.DateTime(2000, 1, 1)))

		Dim dtStaticEndTime As DateTime = Me.dtpStaticEndDate.Value
		dtStaticEndTime =
		dtStaticEndTime.Add(Me.dtpStaticEndTime.Value.Subtract(New System.DateTime(2000, 1, 1)))

		' Ensure the chosen times are within the allowed ranges
		If fRolling = True Then

			' Only the chosen mode is validated; the other mode's values are neither checked nor
			' saved.
			If System.TimeSpan.Compare(dtpSpanRollingDuration, Logging.ConfigLog.MinRollingDuration) < 0 OrElse
				System.TimeSpan.Compare(dtpSpanRollingDuration, Logging.ConfigLog.MaxRollingDuration) > 0 Then
				DortaTra.WinForms.MessageBox.Show(System.String.Format(Core.Strings.ErrorLogBadRollingDuration,
			Logging.ConfigLog.MinRollingDuration),
					WinForms.MessageBoxType.Error)
				If Me.dtpRollingTime.Enabled Then
					Me.dtpRollingTime.Focus()
				End If
				Exit Sub
			End If

		Else

			' Equal start and end times are rejected too.
			If System.DateTime.Compare(dtStaticStartTime, dtStaticEndTime) >= 0 Then
				DortaTra.WinForms.MessageBox.Show(Core.Strings.ErrorLogStaticStartGreaterThanEnd,
					WinForms.MessageBoxType.Error)
				If Me.dtpStaticStartDate.Enabled Then
					Me.dtpStaticStartDate.Focus()
				End If
				Exit Sub
			End If

		End If

		' Fall here and OK is valid since the times are within the limits given above.
		Me.m_cfgLog.IsRolling = fRolling
		If fRolling Then
			Me.m_cfgLog.RollingDuration = dtpSpanRollingDuration
		Else
			Me.m_cfgLog.StartTime = dtStaticStartTime
			Me.m_cfgLog.EndTime = dtStaticEndTime
		End If

		' Change the result to OK since we have succeeded.
		Me.DialogResult = DialogResult.OK

	End Sub

	' Properties
	Public Property Config As Logging.ConfigLog
		Get
			Return Me.m_cfgLog
		End Get
		Set(ByVal value As Logging.ConfigLog)
			Me.m_cfgLog = value
		End Set
	End Property
End Class
End Namespace
