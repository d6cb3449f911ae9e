' Edits an alarm log's configuration in a dialog, in either rolling mode (a duration of up to
' several days) or static mode (a fixed start and end). The caller assigns Config before showing
' the form, and Load copies its values into the controls. The radio handlers enable only the
' active mode's inputs. On OK, the input is validated and written back to that same object, and
' only then is DialogResult set to OK. Time-of-day pickers all use 1 January 2000 as a base date,
' so subtracting that date yields the time as a TimeSpan.
Imports DortaTra.Core
Imports DortaTra.DataStructures.Alarming
Imports DortaTra.WinForms

Namespace Alarming
Public Class FormSetupAlarmLog
    ''' <summary>
    ''' Captured once at construction and used as the custom format, so the date pickers show only
    ''' the date part.
    ''' </summary>
    Private ReadOnly CultureShortDateFormat As String
    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        CultureShortDateFormat = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
    End Sub

    Private m_cfgLog As ConfigAlarmLog = Nothing
    Private Sub FormSetupAlarmLog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Without a configuration there is nothing to edit, so the dialog closes with Abort.
        If m_cfgLog Is Nothing Then
            DialogResult = DialogResult.Abort
            Return
        End If

        radRolling.Checked = m_cfgLog.IsRolling
        radStatic.Checked = Not m_cfgLog.IsRolling
        ' Both handlers are called directly so the enabled state is set even if Checked did not
        ' change and no event fired.
        Call radRolling_CheckedChanged(Me, EventArgs.Empty)
        Call radStatic_CheckedChanged(Me, EventArgs.Empty)

        cmbRollingDays.BeginUpdate()
        cmbRollingDays.Items.Clear()
        For i = 0 To 7
            cmbRollingDays.Items.Add(i)
        Next
        ' The items are boxed Integers 0 to 7, so Days is matched by value. A duration of
        ' 3.06:30:00 selects index 3, and 9 days finds no match and falls back to 0.
        Dim idx As Integer = cmbRollingDays.Items.IndexOf(m_cfgLog.RollingDuration.Days)
        If idx < 0 Then idx = 0
        cmbRollingDays.SelectedIndex = idx
        cmbRollingDays.EndUpdate()

        ' Limiting the picker to a single day keeps Value minus the base date between 00:00:00 and
        ' 23:59:59.
        dtpRollingTime.MinDate = New Date(2000, 1, 1, 0, 0, 0)
        dtpRollingTime.MaxDate = New Date(2000, 1, 1, 23, 59, 59)
        dtpRollingTime.Value = New Date(2000, 1, 1, m_cfgLog.RollingDuration.Hours, m_cfgLog.RollingDuration.Minutes, m_cfgLog.RollingDuration.Seconds)

        dtpStaticStartDate.Format = DateTimePickerFormat.Custom
        dtpStaticStartDate.CustomFormat = CultureShortDateFormat
        dtpStaticStartDate.Value = New Date(m_cfgLog.StartTime.Year, m_cfgLog.StartTime.Month, m_cfgLog.StartTime.Day)
        dtpStaticStartTime.Value = New Date(2000, 1, 1, m_cfgLog.StartTime.Hour, m_cfgLog.StartTime.Minute, m_cfgLog.StartTime.Second)
        dtpStaticEndDate.Format = DateTimePickerFormat.Custom
        dtpStaticEndDate.CustomFormat = CultureShortDateFormat
        dtpStaticEndDate.Value = New Date(m_cfgLog.EndTime.Year, m_cfgLog.EndTime.Month, m_cfgLog.EndTime.Day)
        dtpStaticEndTime.Value = New Date(2000, 1, 1, m_cfgLog.EndTime.Hour, m_cfgLog.EndTime.Minute, m_cfgLog.EndTime.Second)
    End Sub

    Private Sub radRolling_CheckedChanged(sender As Object, e As EventArgs) Handles radRolling.CheckedChanged
        Dim isChecked As Boolean = radRolling.Checked
        cmbRollingDays.Enabled = isChecked
        dtpRollingTime.Enabled = isChecked
    End Sub

    Private Sub radStatic_CheckedChanged(sender As Object, e As EventArgs) Handles radStatic.CheckedChanged
        Dim isChecked As Boolean = radStatic.Checked
        dtpStaticStartDate.Enabled = isChecked
        dtpStaticStartTime.Enabled = isChecked
        dtpStaticEndDate.Enabled = isChecked
        dtpStaticEndTime.Enabled = isChecked
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' None keeps the dialog open when a check below fails (btnOK carries no DialogResult: Mono
        ' would close on it). Only the last line sets OK.
        DialogResult = DialogResult.None
        btnOK.Focus()

        Dim isRolling As Boolean = radRolling.Checked
        ' For example, a picker showing 06:30 with 3 days selected gives 3.06:30:00.
        Dim rollingDur As TimeSpan = dtpRollingTime.Value.Subtract(New Date(2000, 1, 1))
        If cmbRollingDays.SelectedItem IsNot Nothing Then
            Dim days As Integer = CType(cmbRollingDays.SelectedItem, Integer)
            rollingDur = rollingDur.Add(New TimeSpan(days, 0, 0, 0))
        End If

        Dim startTime As Date = dtpStaticStartDate.Value
        ' The start picker's date is combined with the start time picker's time-of-day offset.
        startTime = startTime.Add(dtpStaticStartTime.Value.Subtract(New Date(2000, 1, 1)))
        Dim endTime As Date = dtpStaticEndDate.Value
        endTime = endTime.Add(dtpStaticEndTime.Value.Subtract(New Date(2000, 1, 1)))

        If isRolling Then
            ' Checked only in rolling mode, so static-mode values never block a rolling setup.
            If (rollingDur < ConfigAlarmLog.MinRollingDuration) OrElse (rollingDur > ConfigAlarmLog.MaxRollingDuration) Then
                MessageBox.Show(String.Format(Strings.ErrorLogBadRollingDuration, ConfigAlarmLog.MinRollingDuration), MessageBoxType.Error)
                If dtpRollingTime.Enabled Then
                    dtpRollingTime.Focus()
                End If
                Return
            End If
        Else
            ' An equal start and end is rejected as well, so the static range must have a positive
            ' length.
            If (startTime >= endTime) Then
                MessageBox.Show(Strings.ErrorLogStaticStartGreaterThanEnd, MessageBoxType.Error)
                If dtpStaticStartDate.Enabled Then
                    dtpStaticStartDate.Focus()
                End If
                Return
            End If
        End If

        ' Only the active mode's fields are overwritten, and the other mode's stored values stay
        ' as they were.
        m_cfgLog.IsRolling = isRolling
        If (isRolling) Then
            m_cfgLog.RollingDuration = rollingDur
        Else
            m_cfgLog.StartTime = startTime
            m_cfgLog.EndTime = endTime
        End If
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' The dialog writes directly into the object held here, so the caller sees the changes after
    ''' OK.
    ''' </summary>
    Public Property Config As ConfigAlarmLog
        Get
            Return m_cfgLog
        End Get
        Set(value As ConfigAlarmLog)
            m_cfgLog = value
        End Set
    End Property
End Class
End Namespace
