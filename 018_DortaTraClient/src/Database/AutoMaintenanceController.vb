Imports DortaTra.Database.Properties
Imports DortaTra.Database.Database

Imports System.Timers
Imports System.ComponentModel

Namespace Database

''' --------------------------------------------------------------------------------
''' <summary>
''' Provides the ability to automatically perform housekeeping functions
''' for the Main database.
''' </summary>
''' --------------------------------------------------------------------------------
Public Class AutoMaintenanceController

#Region "Constructors / Destructor"

  Private Sub New()
    ' The timer fires every 60000 ms. It starts disabled and is enabled only by Update, once a
    ' main form supplies the SynchronizingObject.
    m_timMaintenance = New Timer(AutoMaintenanceTime)
    If (m_timMaintenance IsNot Nothing) Then
      m_timMaintenance.Enabled = False
    End If
    ' This value is replaced with the next 00:10 whenever Update enables the timer.
    m_tksCompactTime = Ticks.Now
    AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged
    AddHandler PropertyManager.ModifiedProperty, AddressOf PropertyMngr_ModifiedProperty
  End Sub

#End Region

#Region "Events"

  Private WithEvents m_timMaintenance As Timer

#End Region

#Region "Members"

  ''' <summary>
  ''' Eager singleton. The constructor subscribes to AppInfo and PropertyManager events, so creating
  ''' it starts listening.
  ''' </summary>
  Private Shared s_objInstance As New AutoMaintenanceController()
  Private m_tksCompactTime As Ticks
  Private m_bIsMaintaining As Boolean

#End Region

#Region "Constants"

  Private Const AutoMaintenanceTime As Integer = 60000           '1 minute

#End Region

#Region "Methods"

  Public Shared ReadOnly Property Instance As AutoMaintenanceController
    Get
      Return s_objInstance
    End Get
  End Property

  Public ReadOnly Property DefaultExpireTime As Integer
    Get
      Return 62
    End Get
  End Property

  Public ReadOnly Property ExpireTimes As Integer()
    Get
      Return New Integer() {1, 2, 7, 14, 31, DefaultExpireTime, 92, 182, 365}
    End Get
  End Property

  Public ReadOnly Property Enabled As Boolean
    Get
      If (m_timMaintenance Is Nothing) Then
        Return False
      End If
      ' Without a SynchronizingObject, Elapsed would run on a thread-pool thread. The controller
      ' therefore reports disabled, and Update will not enable it.
      If (m_timMaintenance.SynchronizingObject Is Nothing) Then
        Return False
      End If
      Return m_timMaintenance.Enabled
    End Get
  End Property

  Public Sub Reset()
    If (m_timMaintenance Is Nothing) Then
      Return
    End If
    If (m_timMaintenance.SynchronizingObject Is Nothing) Then
      Return
    End If
    ' Restarting an enabled timer pushes the next run a full interval, one minute, from now.
    If m_timMaintenance.Enabled Then
      m_timMaintenance.Stop()
      m_timMaintenance.Start()
    End If
  End Sub

  Public Sub DoMaintenance()

    Dim pName As String = "db_auto_expire_enable"
    Dim bEnabled As Boolean = PropertyManager.Get(pName, False)
    If bEnabled = False Then
      Return
    End If

    If DatabaseServices.DB.Main.IsClosed() Then
      Return
    End If

    ' Re-entry guard. Elapsed also stops the timer for the length of each run.
    If (m_bIsMaintaining) Then
      Return
    End If

    Dim nDays As Integer = PropertyManager.Get("db_auto_expire_older_than", DefaultExpireTime)
    ' With nDays = 62, every data point and alarm log entry older than 62 days before now is
    ' deleted. With nDays = 0, everything up to now is deleted.
    Dim dtThreshold As DateTime = DateTime.Now.Subtract(New TimeSpan(nDays, 0, 0, 0))

    m_bIsMaintaining = True

    Try


      pName = "DELETE FROM data_point WHERE date_time < " + DatabaseServices.DB.Main.Convert.DateTimeToSql(dtThreshold)
      DatabaseServices.DB.Main.SqlExecute(pName)

      '## Delete the alarm events history.
      DortaTra.Database.Alarming.AlarmServices.DeleteAlarmLogEntries(dtThreshold)

      ' Compaction runs at most once per night. After it runs, the next time is 00:10 of the
      ' following day. If a delete throws, compaction is skipped until a later run.
      If (Ticks.Now.CompareTo(m_tksCompactTime) >= 0) Then

        DatabaseServices.Compact(DatabaseServices.DB.Main, DatabaseServices.DB.Main.PathFileName)
        m_tksCompactTime = CalculateNextCompactTime()

      End If

    Catch Ex As Exception
      ' Errors are logged and not rethrown, so m_bIsMaintaining is always reset and the timer
      ' restarts in the Elapsed handler.
      Logging.DiagnosticServices.Log(Ex)
    End Try

    m_bIsMaintaining = False

  End Sub

  Private Sub Update()

    Dim bEnabled As Boolean = PropertyManager.Get("db_auto_expire_enable", False)

    If (m_timMaintenance Is Nothing) Then
      Return
    End If

    If (m_timMaintenance.SynchronizingObject Is Nothing) Then
      bEnabled = False
    End If
    ' The compact time is reset only when the timer changes from disabled to enabled.
    If (m_timMaintenance.Enabled <> bEnabled) Then
      m_timMaintenance.Enabled = bEnabled
      If (bEnabled) Then
        m_tksCompactTime = CalculateNextCompactTime()
      End If
    End If

  End Sub

#End Region

#Region "Event Handlers"

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Calculates the next time the database is compacted (ten minutes past
  ''' the coming midnight).
  ''' </summary>
  ''' --------------------------------------------------------------------------------
  Private Shared Function CalculateNextCompactTime() As Ticks
    Dim tksNow As Ticks = Ticks.Now
    Dim dtNow As DateTime = DateTime.Now
    Dim dtNext As DateTime = dtNow.AddDays(1)
    ' Example: at 23:30 the result is 00:10 next day, 40 minutes = 2400000 ms. At 00:05 it is
    ' 00:10 a day later, so that night's compaction is skipped.
    dtNext = New DateTime(dtNext.Year, dtNext.Month, dtNext.Day, 0, 10, 0)
    Dim nMilliseconds As Integer = CInt(dtNext.Subtract(dtNow).TotalMilliseconds)
    Return tksNow.AddMilliseconds(nMilliseconds)
  End Function

#Region "Database Auto Expiration/Maintenance"

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Handles the change of auto maintenance enabled/disabled
  ''' </summary>
  ''' <param name="e">An instance of <see cref="DortaTra.Database.Properties.EventArgsProperty" /> that 
  ''' contains event information.</param>
  ''' <remarks>
  '''   This event is raised whenever a database property is modified.  The 
  '''   auto maintenance is enabled/disabled here according to the
  '''   auto expire enable property.
  ''' </remarks>
  ''' --------------------------------------------------------------------------------
  Private Sub PropertyMngr_ModifiedProperty(sender As Object, e As EventArgsProperty)
    ' Only the enable key matters here; db_auto_expire_older_than is read again on every run.
    If e Is Nothing OrElse e.Key Is Nothing OrElse e.Key.Equals("db_auto_expire_enable") = False Then
      Return
    End If

    Update()
  End Sub

#End Region

#Region "Application main form manamgement"

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Handles the Main form changing by synchronizing the maintenance timer
  ''' with the new main form.
  ''' </summary>
  ''' <param name="objSender">The object that invoked this method.</param>
  ''' <param name="e">A System.EventArgs class that contains the Event Arguments
  ''' of this event.</param>
  ''' --------------------------------------------------------------------------------
  Private Sub AppInfo_MainFormChanged(objSender As Object, e As EventArgs)

    If (m_timMaintenance IsNot Nothing) Then
      m_timMaintenance.Stop()
      ' Stop first so that no Elapsed is raised against the old form. If MainForm is Nothing,
      ' Update leaves the timer disabled.
      m_timMaintenance.SynchronizingObject = CType(AppInfo.MainForm, ISynchronizeInvoke)
    End If
    Update()
  End Sub

  ''' --------------------------------------------------------------------------------
  ''' <summary>
  ''' Start the timer after the event is serviced.
  ''' </summary>
  ''' <param name="objSender">The Object that has been raised that needs to be serviced</param>
  ''' <param name="e">A System.EventArgs class that contains the Event Arguments
  ''' of this event.</param>
  ''' <remarks>
  ''' It is necessary to start and stop the timer to avoid being called again
  ''' as soon as the timer expires during the servicing of the event.
  ''' </remarks>
  ''' --------------------------------------------------------------------------------
  Private Sub m_timMaintenance_Elapsed(objSender As Object, e As ElapsedEventArgs) Handles m_timMaintenance.Elapsed
    m_timMaintenance.Stop()
    Me.DoMaintenance()
    m_timMaintenance.Start()

  End Sub

#End Region

#End Region

End Class

End Namespace
