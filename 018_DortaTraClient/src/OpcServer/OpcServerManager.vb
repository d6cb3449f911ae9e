' Mirrors the application's data sets, alarm statuses, alarm log messages and locations into OPC
' DA items kept in a shared configuration object, and passes changes to those items on to the OPC
' server through OpcServerController. Local service events call AddOrUpdateDaItem, which creates
' or overwrites entries in s_cfgOpcServer. The configuration's AddedDaItem and UpdatedDaItem
' events wrap each change in a command on a synchronized queue. A 500 ms timer runs only while a
' main form exists. It hands work to a thread-pool task that drains the queue, writes the
' configuration file once a minute and sends a heartbeat every 30 seconds. Nothing is created or
' wired up unless IsSupported holds when the static constructor runs, and Init replaces the empty
' startup configuration with the saved one.
Imports System.IO
Imports Bribelio.DortaTra
Imports Bribelio.DortaTra.Opc

Namespace OpcServer

  Public Class OpcServerManager

#Region " Private Members "

#Region " Opc Server "

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses at the end of the class receive its item events.
    ''' When Init assigns a newly read configuration, the handlers move to the new instance
    ''' automatically.
    ''' </summary>
    Private Shared WithEvents s_cfgOpcServer As ConfigOpcServer
    ''' <summary>
    ''' Passed into every queued command. It is only created when supported, so IsRunning and the
    ''' timer task treat Nothing as "not running" and do nothing.
    ''' </summary>
    Private Shared s_opcServerController As OpcServerController
    ''' <summary>
    ''' Set once in the static constructor from a file probe. It is the first of the conditions
    ''' checked by IsSupported.
    ''' </summary>
    Private Shared s_bOpcServerAppExists As Boolean  'unless opc server app is installed and visible, this will be false

#End Region

#Region " Task Queue "

    ''' <summary>
    ''' FIFO of pending server commands. The configuration event handlers fill it through
    ''' QueueCommand, and SendQueuedCommands drains it on the timer task.
    ''' </summary>
    Private Shared s_qCommands As Queue

#End Region

#Region " Service "

    ''' <summary>
    ''' Ticks every 500 ms, but only runs while AppInfo.MainForm is set. Its Elapsed handler does no
    ''' work itself and only starts a Task.
    ''' </summary>
    Private Shared WithEvents s_timService As Timers.Timer
    ''' <summary>
    ''' Next time the configuration file is due to be written. It starts at now, so the first tick
    ''' writes, and each write moves it one minute past that tick.
    ''' </summary>
    Private Shared s_tksWriteConfigFileTime As Ticks   'write immediately
    ''' <summary>
    ''' Next time a heartbeat is due. It starts at now and moves 30 seconds ahead after each due
    ''' tick, whether or not a heartbeat was actually sent.
    ''' </summary>
    Private Shared s_tksSendHeartbeatTime As Ticks     'send heartbeat immediately

#End Region

#End Region

    ''' <summary>
    ''' Every member is Shared, so this private constructor only blocks creating instances.
    ''' </summary>
    Private Sub New()
      MyBase.New()
    End Sub

    ''' <summary>
    ''' Runs once, before any shared member is first used. It probes for the server executable in
    ''' the application base directory. Only if IsSupported then passes does it build default
    ''' objects, create the stopped timer and subscribe to the local service events. In the
    ''' unsupported case every field stays Nothing, and the rest of the class relies on those
    ''' Nothing checks to exit early.
    ''' </summary>
    Shared Sub New()

      ' Any exception from building the path or probing the file is logged and treated as "server
      ' not present", so construction itself never throws from here.
      Try
        s_bOpcServerAppExists = File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Bribelio.DortaTra.Opc.Constants.OpcServerFileName))
      Catch ex As Exception
        Logging.DiagnosticServices.Log(ex)
        s_bOpcServerAppExists = False
      End Try

      ' IsSupported reads s_bOpcServerAppExists, so this check has to come after the probe above.
      If IsSupported() Then
        s_cfgOpcServer = New ConfigOpcServer()
        s_opcServerController = New OpcServerController()
        ' Synchronized, as item events enqueue on their own threads while the service task dequeues.
        s_qCommands = Queue.Synchronized(New Queue(1024))

        ' 500 is the interval in milliseconds. The timer stays stopped until
        ' AppInfo_MainFormChanged sees a main form and gives it a synchronizing object.
        s_timService = New Timers.Timer(500)
        If s_timService IsNot Nothing Then
          s_timService.Stop()
        End If

        ' Both due times are set to now, so the first timer task both sends a heartbeat and writes
        ' the configuration.
        s_tksSendHeartbeatTime = Ticks.Now
        s_tksWriteConfigFileTime = Ticks.Now

        AddHandler AppInfo.MainFormChanged, AddressOf AppInfo_MainFormChanged

        ' AddedDataSet publishes the full set of items for a data set. ReceivedCurrentData
        ' refreshes them for each new data point.
        AddHandler DortaTra.Database.DataSets.DataSetServices.AddedDataSet, AddressOf DataSetServices_AddedDataSet
        AddHandler DortaTra.Database.DataSets.DataSetServices.ReceivedCurrentData, AddressOf DataSetServices_ReceivedCurrentData

        ' Alarm status changes, alarm log entries and location edits feed the status, message and
        ' name items.
        AddHandler DortaTra.Database.Alarming.AlarmServices.UpdatedAlarmStatusDataSet, AddressOf AlarmServices_UpdatedAlarmStatusDataSet
        AddHandler DortaTra.Database.Alarming.AlarmServices.AddedAlarmLogEntry, AddressOf AlarmServices_AddedAlarmLogEntry
        AddHandler DortaTra.Database.Locations.LocationServices.ModifiedLocation, AddressOf LocationServices_ModifiedLocation

      End If

    End Sub

    ''' <summary>
    ''' Loads the saved configuration and brings the items up to date. It disposes the current
    ''' configuration, reads the saved one and falls back to an empty one. It then replays
    ''' AddedDataSet for every existing data set, so data sets that appeared before this call still
    ''' get items. After a synchronous file write, it calls the main-form handler so the timer
    ''' starts if a form already exists. It does nothing when unsupported.
    ''' </summary>
    Public Shared Sub Init()

      If Not IsSupported() Then Exit Sub

      If s_cfgOpcServer IsNot Nothing Then s_cfgOpcServer.Dispose()

      ' Because the field is WithEvents, this assignment moves the AddedDaItem, UpdatedDaItem and
      ' RemovedDaItem handlers onto the configuration just read.
      s_cfgOpcServer = OpcServerConfigReader.Read()
      ' When the reader returns Nothing, an empty configuration is used, so later code never
      ' dereferences a missing configuration.
      If s_cfgOpcServer Is Nothing Then
        s_cfgOpcServer = New ConfigOpcServer
      End If

      For Each cd As DortaTra.Database.DataSets.CurrentData In DortaTra.Database.DataSets.DataSetServices.CurrentData
        ' The handler ignores sender, so Nothing is passed. Each call goes through the same
        ' selectable and continuous checks as a live event.
        DataSetServices_AddedDataSet(Nothing, New DortaTra.Database.DataSets.EventArgsCurrentData(cd))
      Next

      ' Written immediately rather than waiting for the timer, so the file already holds the items
      ' seeded above.
      OpcServerConfigWriter.Write(s_cfgOpcServer)

      ' The handler reads AppInfo.MainForm directly, so empty arguments are enough to start or
      ' stop the timer to match the current form.
      AppInfo_MainFormChanged(Nothing, EventArgs.Empty)
    End Sub

    Public Shared Function IsSupported() As Boolean
      ' All three conditions must hold: the server file was found at startup, the platform is
      ' Windows NT, and the startup licence enables the option checked here. AndAlso skips the
      ' licence query when either earlier test fails.
      If s_bOpcServerAppExists AndAlso Environment.OSVersion.Platform = PlatformID.Win32NT AndAlso DortaTra.Database.Licensing.LicenseMonitor.StartupLicense.IsOptionLicensed(14) Then
        Return True
      End If
      Return False
    End Function

    Public Shared Function IsRunning() As Boolean
      ' Reports False when unsupported or when no controller exists. Otherwise it defers to the
      ' controller's own check.
      If IsSupported() = False OrElse s_opcServerController Is Nothing Then
        Return False
      Else
        Return s_opcServerController.IsRunning()
      End If
    End Function

    ''' <summary>
    ''' Called from the configuration event handlers. When unsupported the queue is Nothing, and a
    ''' Nothing command is dropped, so the queue never holds Nothing from this path.
    ''' </summary>
    Private Shared Sub QueueCommand(command As OpcServerCommand)

      If s_qCommands Is Nothing Then Exit Sub
      If command Is Nothing Then Exit Sub

      s_qCommands.Enqueue(command)

    End Sub

    ''' <summary>
    ''' Works through commands head first. A command leaves the queue after it executes
    ''' successfully, or without running once its FailureCount is above 2. The first failed Execute
    ''' stops the drain and leaves that command at the head for the next tick. For example, a head
    ''' command with FailureCount 3 is dequeued without executing, and the loop moves on to the next
    ''' one. Nothing is sent while the server is not running.
    ''' </summary>
    Private Shared Sub SendQueuedCommands()

      Dim cmd As OpcServerCommand

      If s_qCommands Is Nothing Then Exit Sub
      If s_opcServerController Is Nothing Then Exit Sub
      'commands are actually dequeued only when they are executed successfully or have a failure count greater than 2
      If s_qCommands.Count <= 0 Then Exit Sub
      If IsRunning() = False Then Exit Sub

      Do While (s_qCommands.Count > 0)
        ' A Nothing entry at the head is skipped over and dequeued.
        If s_qCommands.Peek IsNot Nothing Then
          cmd = DirectCast(s_qCommands.Peek, OpcServerCommand)
          'support re-sending up to 3 times (0-based index = 2)
          If cmd.FailureCount <= 2 Then
            If cmd.Execute() = False Then
              'if send fails don't send duplicates...just wait and send later...this prevents some race conditions where opc server throws a COM exception when using add reference after the exception occurs from the initial send
              Exit Do
            End If
          End If
        End If
        ' Reached after a successful Execute, a Nothing entry, or a command whose FailureCount is
        ' above 2. A failed Execute leaves the loop before this line.
        s_qCommands.Dequeue()
      Loop

    End Sub

#Region " OPC DA Items "

    ''' <summary>
    ''' Uses change filtering, so an item is only rewritten when its value or quality differs.
    ''' </summary>
    Private Shared Sub AddOrUpdateDaItem(sItemName As String, itemData As Bribelio.DortaTra.Opc.OpcDaItemData)
      AddOrUpdateDaItem(sItemName, itemData, False)
    End Sub
    ''' <summary>
    ''' Finds the item by name and creates it with a fresh unique handle when it is missing. An
    ''' existing item's data is replaced in three cases: the incoming quality is
    ''' Bad.WaitingForInitialData, the caller forces the write, or the value or quality differs. For
    ''' example, a stored 5/Good item receiving 5/Good with a newer time stamp is left as it is,
    ''' unless forced, so its old time stamp stays. Empty or Nothing names, or a missing
    ''' configuration, are ignored.
    ''' </summary>
    Private Shared Sub AddOrUpdateDaItem(sItemName As String, itemData As Bribelio.DortaTra.Opc.OpcDaItemData, bAllowDuplicateValueAndQuality As Boolean)

      If sItemName Is Nothing OrElse s_cfgOpcServer Is Nothing OrElse sItemName.Length <= 0 Then Exit Sub

      Dim cfg As ConfigOpcDaItem
      Dim iHandle As Integer

      'need to check for existing item so existing data is preserved.  We are using an indexed dictionary so we can search by key or index.
      cfg = s_cfgOpcServer.DA.Items.Item(sItemName)

      If cfg Is Nothing Then
        ' The handle comes from the item collection itself, so it is unique among the current DA
        ' items. Adding the item is what raises AddedDaItem.
        iHandle = s_cfgOpcServer.DA.Items.CreateUniqueHandle()
        cfg = New ConfigOpcDaItem(iHandle, sItemName, itemData)
        s_cfgOpcServer.DA.Items.Add(cfg)
      Else
        'only update if data or quality changed or after allow duplicates is set to true to support instrument/location status times and the verify DA item data and log file
        If itemData.Quality.Equals(Opc.OpcDaItemQualities.Bad.WaitingForInitialData) OrElse _
           (bAllowDuplicateValueAndQuality = True OrElse ((itemData.Value.Equals(cfg.Data.Value) = False) OrElse (itemData.Quality.Equals(cfg.Data.Quality) = False))) Then
          cfg.Data = itemData
        End If
      End If

    End Sub

    ''' <summary>
    ''' Publishes the effective alarm and warning limits for one data set. It scans every enabled
    ''' alarm trigger that applies to the data set and converts each enabled limit into the data
    ''' set's units. For high limits it keeps the lowest value, and for low limits the highest. For
    ''' example, high alarms of 80 and 75 publish 75, and low alarms of 10 and 15 publish 15. A
    ''' level that no trigger enables publishes 0 with its Enabled item False. Each value and flag
    ''' goes to both the instrument and the location item names.
    ''' </summary>
    Private Shared Sub UpdateDaItemLimits(cfgDataSet As DataStructures.DataSets.ConfigDataSet)

      Dim cd As DortaTra.Database.DataSets.CurrentData
      Dim itemData As Opc.OpcDaItemData

      Dim limitTrigger As DataStructures.Alarming.ConfigAlarmTrigger
      Dim limitLevel As DataStructures.Alarming.ConfigAlarmTriggerLimit

      Dim dataSetItemGroup As OpcDaItemNameGroupDataSet

      Dim units As DataStructures.DataSets.Units
      Dim timeStamp As DateTime
      Dim dLimit As Double

      Dim dInstHighAlarmLimit As Double = 0
      Dim dInstLowAlarmLimit As Double = 0
      Dim dInstHighWarnLimit As Double = 0
      Dim dInstLowWarnLimit As Double = 0

      Dim bInstHighAlarmLimitEnabled As Boolean = False
      Dim bInstLowAlarmLimitEnabled As Boolean = False
      Dim bInstHighWarnLimitEnabled As Boolean = False
      Dim bInstLowWarnLimitEnabled As Boolean = False

      If cfgDataSet Is Nothing Then Exit Sub

      dataSetItemGroup = New OpcDaItemNameGroupDataSet(cfgDataSet)
      If dataSetItemGroup Is Nothing Then Exit Sub

      ' An ID with no current data returns Nothing, and then nothing is published.
      cd = DortaTra.Database.DataSets.DataSetServices.CurrentData(cfgDataSet.DataSetID)

      If cd Is Nothing Then Exit Sub

      units = cd.Units
      ' The data point's time stamp is preferred. LastUpdated is used when there is no point or
      ' its stamp is DateTime.MinValue.
      If cd.HasDataPoint AndAlso cd.DataPoint.TimeStamp > DateTime.MinValue Then
        timeStamp = cd.DataPoint.TimeStamp
      Else
        timeStamp = cd.LastUpdated
      End If

      ' A trigger counts only when it exists, is enabled, has limits, and AlarmServices says it
      ' applies to this data set and its units.
      For Each limitTrigger In DortaTra.Database.Alarming.AlarmServices.AlarmTriggers
        If limitTrigger IsNot Nothing AndAlso
           limitTrigger.Enabled = True AndAlso
           limitTrigger.Limits IsNot Nothing AndAlso
           DortaTra.Database.Alarming.AlarmServices.DoesAlarmTriggerApply(limitTrigger, cfgDataSet, cd.Units) Then

          'High Alarm
          limitLevel = limitTrigger.Limits(DataStructures.Alarming.AlarmLimitTypes.AlarmHigh)
          If limitLevel IsNot Nothing AndAlso limitLevel.Enabled = True Then
            ' Conversion runs before the comparison, so triggers set in different units are
            ' compared on the data set's scale.
            dLimit = DortaTra.Database.DataSets.UnitServices.Convert(limitLevel.Value, limitTrigger.Units, units)
            ' The first enabled high alarm sets the value, and later ones can only lower it.
            If bInstHighAlarmLimitEnabled = False Then
              bInstHighAlarmLimitEnabled = True
              dInstHighAlarmLimit = dLimit
            Else
              If dLimit < dInstHighAlarmLimit Then
                dInstHighAlarmLimit = dLimit
              End If
            End If
          End If

          'Low Alarm
          limitLevel = limitTrigger.Limits(DataStructures.Alarming.AlarmLimitTypes.AlarmLow)
          If limitLevel IsNot Nothing AndAlso limitLevel.Enabled = True Then
            dLimit = DortaTra.Database.DataSets.UnitServices.Convert(limitLevel.Value, limitTrigger.Units, units)
            ' The first enabled low alarm sets the value, and later ones can only raise it.
            If bInstLowAlarmLimitEnabled = False Then
              bInstLowAlarmLimitEnabled = True
              dInstLowAlarmLimit = dLimit
            Else
              If dLimit > dInstLowAlarmLimit Then
                dInstLowAlarmLimit = dLimit
              End If
            End If
          End If

          'High Warning
          limitLevel = limitTrigger.Limits(DataStructures.Alarming.AlarmLimitTypes.WarningHigh)
          If limitLevel IsNot Nothing AndAlso limitLevel.Enabled Then
            dLimit = DortaTra.Database.DataSets.UnitServices.Convert(limitLevel.Value, limitTrigger.Units, units)
            If bInstHighWarnLimitEnabled = False Then
              bInstHighWarnLimitEnabled = True
              dInstHighWarnLimit = dLimit
            Else
              If dLimit < dInstHighWarnLimit Then
                dInstHighWarnLimit = dLimit
              End If
            End If
          End If

          'Low Warning
          limitLevel = limitTrigger.Limits(DataStructures.Alarming.AlarmLimitTypes.WarningLow)
          If limitLevel IsNot Nothing AndAlso limitLevel.Enabled Then
            dLimit = DortaTra.Database.DataSets.UnitServices.Convert(limitLevel.Value, limitTrigger.Units, units)
            If bInstLowWarnLimitEnabled = False Then
              bInstLowWarnLimitEnabled = True
              dInstLowWarnLimit = dLimit
            Else
              If dLimit > dInstLowWarnLimit Then
                dInstLowWarnLimit = dLimit
              End If
            End If
          End If

        End If
      Next

      ' Every pair is published even when unused. The default overload means unchanged limits do
      ' not rewrite their items on each data point.
      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(dInstHighAlarmLimit, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusAlarmHighLimitValue, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusAlarmHighLimitValue, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(bInstHighAlarmLimitEnabled, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusAlarmHighLimitEnabled, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusAlarmHighLimitEnabled, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(dInstLowAlarmLimit, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusAlarmLowLimitValue, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusAlarmLowLimitValue, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(bInstLowAlarmLimitEnabled, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusAlarmLowLimitEnabled, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusAlarmLowLimitEnabled, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(dInstHighWarnLimit, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusWarningHighLimitValue, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusWarningHighLimitValue, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(bInstHighWarnLimitEnabled, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusWarningHighLimitEnabled, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusWarningHighLimitEnabled, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(dInstLowWarnLimit, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusWarningLowLimitValue, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusWarningLowLimitValue, itemData)

      itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(bInstLowWarnLimitEnabled, timeStamp, Bribelio.DortaTra.Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusWarningLowLimitEnabled, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusWarningLowLimitEnabled, itemData)

    End Sub

    'Host consumer expects:
    '1: Normal Status
    '2: Warning Status
    '3: Alarm (Critical) Status
    Private Shared Function GetStatusNumberFrom(status As DataStructures.Alarming.AlarmStatus) As Integer

      ' None and Normal both map to 1. Any status that is none of Normal, Warning or Alarm returns
      ' 0, a value outside the 1 to 3 range the consumer expects.
      If status.Equals(DataStructures.Alarming.AlarmStatuses.None, True) OrElse status.Equals(DataStructures.Alarming.AlarmStatuses.Normal, True) Then
        Return 1
      ElseIf status.Equals(DataStructures.Alarming.AlarmStatuses.Warning, True) Then
        Return 2
      ElseIf status.Equals(DataStructures.Alarming.AlarmStatuses.Alarm, True) Then
        Return 3
      Else
        Return 0
      End If

    End Function

#End Region

#Region " Service "

    ''' <summary>
    ''' Ties the timer to the main form. The timer is stopped and the form is set as
    ''' SynchronizingObject, so Elapsed is raised on the form's thread. The timer restarts only when
    ''' a form exists. When the form becomes Nothing, the synchronizing object is cleared, the timer
    ''' stays stopped, and a final synchronous write follows once any pending asynchronous write has
    ''' finished. It does nothing when unsupported, because the timer is then Nothing.
    ''' </summary>
    Private Shared Sub AppInfo_MainFormChanged(sender As Object, e As EventArgs)
      If s_timService IsNot Nothing Then

        s_timService.Stop()
        s_timService.SynchronizingObject = DirectCast(AppInfo.MainForm, System.ComponentModel.ISynchronizeInvoke)
        If (Not AppInfo.MainForm Is Nothing) Then
          s_timService.Start()
        End If

        If AppInfo.MainForm Is Nothing Then
          'ensure last write is completed before writing the final configuration
          OpcServerConfigWriter.WaitForWriteToEnd()
          OpcServerConfigWriter.Write(s_cfgOpcServer)
        End If

      End If
    End Sub

    ''' <summary>
    ''' Elapsed arrives on the form's thread, but all the work is done in a Task.Run task, so server
    ''' calls and file writes do not block the UI. The Static _inProgress flag is shared by every
    ''' tick. A tick that finds the previous task still running returns at once. For example, a 2
    ''' second drain causes about three 500 ms ticks to be skipped.
    ''' </summary>
    Private Shared Sub s_timService_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles s_timService.Elapsed

      ' A Static local keeps its value between calls, and its initialiser runs only once.
      Static _inProgress As Boolean = False

      Dim _action As Action = Sub()

                                ' Captured at the start of the task, so both due-time checks and
                                ' the next due times use the same moment.
                                Dim ticksUtcNow As Ticks = Ticks.Now

                                If s_opcServerController Is Nothing OrElse _inProgress Then Exit Sub

                                _inProgress = True

                                Try
                                  ' The queue is drained before the periodic write and heartbeat
                                  ' in each tick.
                                  SendQueuedCommands()

                                  'write config file every minute
                                  If ticksUtcNow.CompareTo(s_tksWriteConfigFileTime) >= 0 Then
                                    OpcServerConfigWriter.AsyncWrite(s_cfgOpcServer)
                                    s_tksWriteConfigFileTime = ticksUtcNow.AddMinutes(1)
                                    ' Clear removes every pending command, including one left at
                                    ' the head after a failed Execute. Those commands are not sent
                                    ' afterwards.
                                    s_qCommands.Clear() 'the command queue can hold a very large number of items in memory, so clear the queue once after writing to disk
                                  End If

                                  'send heartbeat every 30 seconds
                                  If ticksUtcNow.CompareTo(s_tksSendHeartbeatTime) >= 0 Then
                                    ' When the server is not running no heartbeat is sent, but the
                                    ' due time still moves ahead 30 seconds below.
                                    If IsRunning() = True Then
                                      s_opcServerController.SendHeartbeat()
                                    End If
                                    s_tksSendHeartbeatTime = ticksUtcNow.AddSeconds(30)
                                  End If

                                Catch ex As Exception
                                  Logging.DiagnosticServices.Log(ex)
                                Finally
                                  _inProgress = False
                                End Try

                              End Sub

      ' The task is not awaited. Its exceptions are already handled inside the lambda.
      Task.Run(_action)
    End Sub

#End Region

#Region " DortaTra Local Service Event Handlers "

    ''' <summary>
    ''' Publishes the complete item set for a data set, but only for selectable data types with
    ''' continuous collection. A stamped data point gives its value with Good or Uncertain quality,
    ''' depending on the point status. Otherwise the value is 0 with Bad.WaitingForInitialData
    ''' quality, which AddOrUpdateDaItem always writes. Init also calls this for every existing data
    ''' set.
    ''' </summary>
    Private Shared Sub DataSetServices_AddedDataSet(sender As Object, e As DortaTra.Database.DataSets.EventArgsCurrentData)

      Dim dtmNow As DateTime = DateTime.Now
      Dim timeStamp As DateTime
      Dim dataSetStatus As DataStructures.Alarming.CurrentStatusDataSet
      Dim instrument As DataStructures.Instrumentation.Devices.ConfigInstrument
      Dim location As DataStructures.Locations.ConfigLocation
      Dim itemData As Opc.OpcDaItemData
      Dim quality As Opc.OpcDaItemQuality
      Dim dataSetItemGroup As OpcDaItemNameGroupDataSet
      Dim locationItemGroup As OpcDaItemNameGroupLocation
      Dim instUnitsShortName As String
      Dim statusNum As Integer
      Dim bStatusBool As Boolean

      If e Is Nothing OrElse s_cfgOpcServer Is Nothing OrElse e.CurrentData Is Nothing OrElse e.CurrentData.Config Is Nothing Then
        Exit Sub
      End If

      ' Each lookup may return Nothing, and the code below checks status, instrument and location
      ' before using them.
      dataSetStatus = DortaTra.Database.Alarming.AlarmServices.DataSetStatuses.Item(e.CurrentData.Config.DataSetID)
      instrument = DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items.Item(e.CurrentData.Config.InstrumentID)
      location = DortaTra.Database.Locations.LocationServices.Items.Item(e.CurrentData.Config.LocationID)

      'only do this once
      If e.CurrentData.Config.DataType.IsSelectable = True Then
        ' Other collection types publish nothing here.
        If e.CurrentData.DataCollectionType.Equals(DataStructures.DataSets.DataCollectionTypes.Continuous) Then
          'setup a data set group with item names, where all are indexed with same index position, and use it to add or update all item data below
          dataSetItemGroup = New OpcDaItemNameGroupDataSet(e.CurrentData.Config)
          If dataSetItemGroup IsNot Nothing Then
            locationItemGroup = New OpcDaItemNameGroupLocation(e.CurrentData.Config.LocationID)
            If locationItemGroup IsNot Nothing Then
              ' A point with DateTime.MinValue as its stamp is treated as having no data yet.
              If e.CurrentData.HasDataPoint() AndAlso e.CurrentData.DataPoint.TimeStamp <> DateTime.MinValue Then
                If e.CurrentData.DataPoint.Status.IsGood Then
                  quality = Opc.OpcDaItemQualities.Good.NonSpecific
                Else
                  quality = Opc.OpcDaItemQualities.Uncertain.NonSpecific
                End If
                timeStamp = e.CurrentData.DataPoint.TimeStamp
                itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(e.CurrentData.DataPoint.Value, timeStamp, quality)
              Else
                timeStamp = e.CurrentData.LastUpdated
                quality = Opc.OpcDaItemQualities.Bad.WaitingForInitialData
                ' The value 0 is only a placeholder. The quality marks it as waiting for initial
                ' data.
                itemData = New Bribelio.DortaTra.Opc.OpcDaItemData(0, timeStamp, quality)
              End If

              'DA_Item, Instrument.Data
              'DA_Item, Location.Data
              AddOrUpdateDaItem(dataSetItemGroup.InstrumentData, itemData, True)
              AddOrUpdateDaItem(dataSetItemGroup.LocationData, itemData, True)

              ' The invariant culture keeps the published unit name the same whatever the UI
              ' language is.
              instUnitsShortName = e.CurrentData.Units.NameShort(Globalization.CultureInfo.InvariantCulture)

              'DA_Item, Instrument.Units
              'DA_Item, Location.Units
              itemData = New Opc.OpcDaItemData(instUnitsShortName, timeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)
              AddOrUpdateDaItem(dataSetItemGroup.InstrumentUnits, itemData)
              AddOrUpdateDaItem(dataSetItemGroup.LocationUnits, itemData)

              'DA_Item, Location.SensorSerialNumber
              If instrument IsNot Nothing Then
                instUnitsShortName = instrument.SerialNumber
                itemData = New Opc.OpcDaItemData(instUnitsShortName, timeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)
              Else
                ' When the instrument is unknown, an empty string is published with waiting
                ' quality, so clients can tell it is missing.
                itemData = New Opc.OpcDaItemData(String.Empty, timeStamp, Opc.OpcDaItemQualities.Bad.WaitingForInitialData)
              End If
              AddOrUpdateDaItem(dataSetItemGroup.LocationSensorSerialNumber, itemData)

              'DA_Item, Location.SensorModel
              If instrument IsNot Nothing Then
                instUnitsShortName = instrument.Model
                itemData = New Opc.OpcDaItemData(instUnitsShortName, timeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)
              Else
                itemData = New Opc.OpcDaItemData(String.Empty, timeStamp, Opc.OpcDaItemQualities.Bad.WaitingForInitialData)
              End If
              AddOrUpdateDaItem(dataSetItemGroup.LocationSensorModel, itemData)

              'DA_Item, Instrument.StatusMessage
              'DA_Item, Location.StatusMessage
              itemData = New Opc.OpcDaItemData(String.Empty, timeStamp, Opc.OpcDaItemQualities.Bad.WaitingForInitialData)
              ' Forced, so adding or re-adding a data set always resets the message to empty with
              ' waiting quality. AlarmServices_AddedAlarmLogEntry fills it later.
              AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusMessage, itemData, True)
              AddOrUpdateDaItem(dataSetItemGroup.LocationStatusMessage, itemData, True)

              ' The alarm service's status is used only once it has been updated (LastUpdated
              ' after MinValue), and it is stamped with that time. The quality follows the data
              ' point computed above. Otherwise the number is 0 at the data time stamp.
              If dataSetStatus IsNot Nothing AndAlso dataSetStatus.LastUpdated > DateTime.MinValue Then
                statusNum = GetStatusNumberFrom(dataSetStatus.AlarmStatus)
                itemData = New Opc.OpcDaItemData(statusNum, dataSetStatus.LastUpdated, quality)
              Else
                itemData = New Opc.OpcDaItemData(0, timeStamp, quality)
              End If

              'Da_Item, Instrument.StatusNumber
              'Da_Item, Location.StatusNumber
              AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusNumber, itemData)
              AddOrUpdateDaItem(dataSetItemGroup.LocationStatusNumber, itemData)

              If dataSetStatus IsNot Nothing AndAlso dataSetStatus.LastUpdated > DateTime.MinValue Then
                ' True only for exactly the Alarm status. A Warning sets the separate warning flag
                ' below instead.
                bStatusBool = dataSetStatus.AlarmStatus.Equals(DataStructures.Alarming.AlarmStatuses.Alarm, True)
                itemData = New Opc.OpcDaItemData(bStatusBool, dataSetStatus.LastUpdated, quality)
              Else
                itemData = New Opc.OpcDaItemData(False, timeStamp, quality)
              End If

              'Da_Item, Instrument.StatusAlarmTriggered
              'Da_Item, Location.StatusAlarmTriggered
              AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusAlarmTriggered, itemData)
              AddOrUpdateDaItem(dataSetItemGroup.LocationStatusAlarmTriggered, itemData)

              If dataSetStatus IsNot Nothing AndAlso dataSetStatus.LastUpdated > DateTime.MinValue Then
                bStatusBool = dataSetStatus.AlarmStatus.Equals(DataStructures.Alarming.AlarmStatuses.Warning, True)
                itemData = New Opc.OpcDaItemData(bStatusBool, dataSetStatus.LastUpdated, quality)
              Else
                itemData = New Opc.OpcDaItemData(False, timeStamp, quality)
              End If

              'Da_Item, Instrument.StatusWarningTriggered
              'Da_Item, Location.StatusWarningTriggered
              AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusWarningTriggered, itemData)
              AddOrUpdateDaItem(dataSetItemGroup.LocationStatusWarningTriggered, itemData)

              'Da_Item,... various *Limit* items..., Instrument....
              'Da_Item,... various *Limit* items..., Location....
              UpdateDaItemLimits(e.CurrentData.Config)

              ' Fault items always use Good quality when a status exists. When there is no status,
              ' all eight fault items get False with waiting quality in the Else branch.
              If dataSetStatus IsNot Nothing AndAlso dataSetStatus.LastUpdated > DateTime.MinValue Then
                bStatusBool = dataSetStatus.AlarmStatus.InFault
                itemData = New Opc.OpcDaItemData(bStatusBool, dataSetStatus.LastUpdated, Opc.OpcDaItemQualities.Good.NonSpecific)

                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusFaultTriggered, itemData)

                ' Each fault flag is set when all bits of its StatusBits value are present in
                ' the point's status. Other bits in the status do not matter.
                bStatusBool = ((e.CurrentData.DataPoint.Status.Value And DataStructures.DataSets.StatusBits.Service) = DataStructures.DataSets.StatusBits.Service)
                itemData = New Opc.OpcDaItemData(bStatusBool, dataSetStatus.LastUpdated, Opc.OpcDaItemQualities.Good.NonSpecific)

                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusServiceFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusServiceFaultTriggered, itemData)

                bStatusBool = ((e.CurrentData.DataPoint.Status.Value And DataStructures.DataSets.StatusBits.BadFlow) = DataStructures.DataSets.StatusBits.BadFlow)
                itemData = New Opc.OpcDaItemData(bStatusBool, dataSetStatus.LastUpdated, Opc.OpcDaItemQualities.Good.NonSpecific)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusFlowFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusFlowFaultTriggered, itemData)

                bStatusBool = ((e.CurrentData.DataPoint.Status.Value And DataStructures.DataSets.StatusBits.BadLaser) = DataStructures.DataSets.StatusBits.BadLaser)
                itemData = New Opc.OpcDaItemData(bStatusBool, dataSetStatus.LastUpdated, Opc.OpcDaItemQualities.Good.NonSpecific)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusLaserFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusLaserFaultTriggered, itemData)

              Else
                ' One waiting value is shared by the general, service, flow and laser fault items,
                ' on both the instrument and the location side.
                itemData = New Opc.OpcDaItemData(False, timeStamp, Opc.OpcDaItemQualities.Bad.WaitingForInitialData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusServiceFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusServiceFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusFlowFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusFlowFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusLaserFaultTriggered, itemData)
                AddOrUpdateDaItem(dataSetItemGroup.LocationStatusLaserFaultTriggered, itemData)
              End If
              ' Location names are stamped with the current local time, not the data time.
              If location IsNot Nothing Then
                itemData = New Opc.OpcDaItemData(location.NameLong, dtmNow, Opc.OpcDaItemQualities.Good.NonSpecific)
                AddOrUpdateDaItem(locationItemGroup.LongName, itemData)
                itemData = New Opc.OpcDaItemData(location.NameShort, dtmNow, Opc.OpcDaItemQualities.Good.NonSpecific)
                AddOrUpdateDaItem(locationItemGroup.ShortName, itemData)
              End If

            End If
          End If
        End If
      End If

    End Sub

    ''' <summary>
    ''' Refreshes a data set's items for each new data point of a continuous collection. It
    ''' publishes the value (forced), units, serial number and model when the instrument is known,
    ''' limits, and fault flags. The status number, alarm flag and warning flag are left to
    ''' AlarmServices_UpdatedAlarmStatusDataSet.
    ''' </summary>
    Private Shared Sub DataSetServices_ReceivedCurrentData(sender As Object, e As DortaTra.Database.DataSets.EventArgsCurrentData)

      If e Is Nothing OrElse s_cfgOpcServer Is Nothing OrElse e.CurrentData Is Nothing OrElse e.CurrentData.Config Is Nothing Then
        Exit Sub
      End If

      Dim instrument As DataStructures.Instrumentation.Devices.ConfigInstrument
      Dim daItemData As ConfigOpcDaItem
      Dim itemData As Opc.OpcDaItemData
      Dim quality As Opc.OpcDaItemQuality

      Dim dataSetItemGroup As OpcDaItemNameGroupDataSet
      dataSetItemGroup = New OpcDaItemNameGroupDataSet(e.CurrentData.Config)

      If dataSetItemGroup Is Nothing Then
        Exit Sub
      End If

      Dim instUnitsShortName As String

      If e.CurrentData.DataCollectionType.Equals(DataStructures.DataSets.DataCollectionTypes.Continuous) Then  'send alarming and dataset data to opc da items, all others assumed to feed an instrument measurement data set
        'use first data point returned as best source for time of data 
        '(or updated time of data set)
        daItemData = s_cfgOpcServer.DA.Items(dataSetItemGroup.InstrumentData)
        ' When the InstrumentData item does not exist yet, the check is skipped and the item is
        ' created further down.
        If daItemData IsNot Nothing Then
          With e.CurrentData.DataPoint
            ' When the stored item already carries this exact time stamp, the whole update is
            ' skipped, even if the value differs.
            If .TimeStamp.Equals(daItemData.Data.TimeStamp) Then
              Exit Sub
            End If
          End With
        End If

        instrument = DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items(e.CurrentData.Config.InstrumentID)

        If e.CurrentData.DataPoint.Status.IsGood Then
          quality = Opc.OpcDaItemQualities.Good.NonSpecific
        Else
          quality = Opc.OpcDaItemQualities.Uncertain.NonSpecific
        End If

        itemData = New Opc.OpcDaItemData(e.CurrentData.DataPoint.Value, e.CurrentData.DataPoint.TimeStamp, quality)

        ' Forced, so every new point refreshes the item even when its value and quality repeat.
        AddOrUpdateDaItem(dataSetItemGroup.InstrumentData, itemData, True)
        AddOrUpdateDaItem(dataSetItemGroup.LocationData, itemData, True)

        'set units
        instUnitsShortName = e.CurrentData.Units.NameShort(Globalization.CultureInfo.InvariantCulture)
        itemData = New Opc.OpcDaItemData(instUnitsShortName, e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)
        AddOrUpdateDaItem(dataSetItemGroup.InstrumentUnits, itemData)
        AddOrUpdateDaItem(dataSetItemGroup.LocationUnits, itemData)

        'set serial number
        If instrument IsNot Nothing Then
          instUnitsShortName = instrument.SerialNumber
          ' Unlike AddedDataSet, an unknown instrument leaves the serial number and model items as
          ' they were, rather than marking them as waiting.
          itemData = New Opc.OpcDaItemData(instUnitsShortName, e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)
          AddOrUpdateDaItem(dataSetItemGroup.LocationSensorSerialNumber, itemData)
        End If

        'set model
        If instrument IsNot Nothing Then
          instUnitsShortName = instrument.Model
          itemData = New Opc.OpcDaItemData(instUnitsShortName, e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)
          AddOrUpdateDaItem(dataSetItemGroup.LocationSensorModel, itemData)
        End If

        'Be sure to set limits on the sensors data before setting status (this allows data to be analyzed for alarming updated, then status items updated for each in sequence (data then status)

        UpdateDaItemLimits(e.CurrentData.Config)

        ' Here the general fault flag comes from the point's IsBad status. AddedDataSet uses the
        ' alarm status InFault instead.
        itemData = New Opc.OpcDaItemData(e.CurrentData.DataPoint.Status.IsBad, e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)

        AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusFaultTriggered, itemData)
        AddOrUpdateDaItem(dataSetItemGroup.LocationStatusFaultTriggered, itemData)

        ' The same all-bits test as in AddedDataSet: the flag is True only when every bit of
        ' StatusBits.Service is set in the point's status.
        itemData = New Opc.OpcDaItemData(((e.CurrentData.DataPoint.Status.Value And DataStructures.DataSets.StatusBits.Service) = DataStructures.DataSets.StatusBits.Service), e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)

        AddOrUpdateDaItem(dataSetItemGroup.LocationStatusServiceFaultTriggered, itemData)
        AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusServiceFaultTriggered, itemData)

        itemData = New Opc.OpcDaItemData(((e.CurrentData.DataPoint.Status.Value And DataStructures.DataSets.StatusBits.BadFlow) = DataStructures.DataSets.StatusBits.BadFlow), e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)

        AddOrUpdateDaItem(dataSetItemGroup.LocationStatusFlowFaultTriggered, itemData)
        AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusFlowFaultTriggered, itemData)

        itemData = New Opc.OpcDaItemData(((e.CurrentData.DataPoint.Status.Value And DataStructures.DataSets.StatusBits.BadLaser) = DataStructures.DataSets.StatusBits.BadLaser), e.CurrentData.DataPoint.TimeStamp, Opc.OpcDaItemQualities.Good.NonSpecific)

        AddOrUpdateDaItem(dataSetItemGroup.LocationStatusLaserFaultTriggered, itemData)
        AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusLaserFaultTriggered, itemData)
      End If

    End Sub

    ''' <summary>
    ''' Publishes the alarm state for a data set whenever the alarm service updates it. Quality is
    ''' Uncertain while the status is in fault and Good otherwise, and every value is stamped with
    ''' the status's LastUpdated. For example, a Warning status publishes number 2, alarm False and
    ''' warning True. There is no collection-type check here, and the name group is built from the
    ''' DataSetID alone.
    ''' </summary>
    Private Shared Sub AlarmServices_UpdatedAlarmStatusDataSet(sender As Object, e As DataStructures.Alarming.EventArgsCurrentStatusDataSet)

      If e Is Nothing OrElse e.CurrentStatus Is Nothing Then
        Exit Sub
      End If

      Dim itemData As Opc.OpcDaItemData
      Dim quality As Opc.OpcDaItemQuality
      Dim statusNum As Integer
      Dim bStatusBool As Boolean

      Dim dataSetItemGroup As OpcDaItemNameGroupDataSet = New OpcDaItemNameGroupDataSet(e.CurrentStatus.DataSetID)

      If dataSetItemGroup Is Nothing Then
        Exit Sub
      End If

      If e.CurrentStatus.AlarmStatus.InFault Then
        quality = Opc.OpcDaItemQualities.Uncertain.NonSpecific
      Else
        quality = Opc.OpcDaItemQualities.Good.NonSpecific
      End If

      statusNum = GetStatusNumberFrom(e.CurrentStatus.AlarmStatus)
      itemData = New Opc.OpcDaItemData(statusNum, e.CurrentStatus.LastUpdated, quality)

      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusNumber, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusNumber, itemData)

      bStatusBool = e.CurrentStatus.AlarmStatus.Equals(DataStructures.Alarming.AlarmStatuses.Alarm, True)
      itemData = New Opc.OpcDaItemData(bStatusBool, e.CurrentStatus.LastUpdated, quality)

      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusAlarmTriggered, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusAlarmTriggered, itemData)

      bStatusBool = e.CurrentStatus.AlarmStatus.Equals(DataStructures.Alarming.AlarmStatuses.Warning, True)
      itemData = New Opc.OpcDaItemData(bStatusBool, e.CurrentStatus.LastUpdated, quality)

      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusWarningTriggered, itemData)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusWarningTriggered, itemData)

    End Sub

    ''' <summary>
    ''' Publishes the newest alarm log message for the entry's data set, with the entry's own time
    ''' stamp and Good quality.
    ''' </summary>
    Private Shared Sub AlarmServices_AddedAlarmLogEntry(sender As Object, e As DataStructures.Alarming.EventArgsAlarmLogEntry)

      If e Is Nothing OrElse e.AlarmLogEntry Is Nothing Then
        Exit Sub
      End If

      Dim itemData As Opc.OpcDaItemData
      Dim quality As Opc.OpcDaItemQuality

      Dim dataSetItemGroup As OpcDaItemNameGroupDataSet
      dataSetItemGroup = New OpcDaItemNameGroupDataSet(e.AlarmLogEntry.DataSetID)

      If dataSetItemGroup Is Nothing Then
        Exit Sub
      End If

      quality = Opc.OpcDaItemQualities.Good.NonSpecific
      itemData = New Opc.OpcDaItemData(e.AlarmLogEntry.Message, e.AlarmLogEntry.TimeStamp, quality)

      ' Forced, so a repeat of the same message text still updates the item and its time stamp.
      AddOrUpdateDaItem(dataSetItemGroup.InstrumentStatusMessage, itemData, True)
      AddOrUpdateDaItem(dataSetItemGroup.LocationStatusMessage, itemData, True)

    End Sub

    ''' <summary>
    ''' Republishes a location's long and short names, stamped with the current local time, whenever
    ''' the location is modified.
    ''' </summary>
    Private Shared Sub LocationServices_ModifiedLocation(sender As Object, e As DataStructures.Locations.EventArgsLocation)

      Dim itemData As Opc.OpcDaItemData
      Dim locationItemGroup As OpcDaItemNameGroupLocation
      Dim dtmNow As DateTime = DateTime.Now

      If e Is Nothing OrElse e.Location Is Nothing Then
        Exit Sub
      End If

      ' The name group is built from the location object here, while AddedDataSet builds it from
      ' the location ID.
      locationItemGroup = New OpcDaItemNameGroupLocation(e.Location)
      If locationItemGroup Is Nothing Then
        Exit Sub
      End If

      itemData = New Opc.OpcDaItemData(e.Location.NameLong, dtmNow, Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(locationItemGroup.LongName, itemData)
      itemData = New Opc.OpcDaItemData(e.Location.NameShort, dtmNow, Opc.OpcDaItemQualities.Good.NonSpecific)
      AddOrUpdateDaItem(locationItemGroup.ShortName, itemData)

    End Sub

#End Region

#Region " Configuration Changed Subscribers "

    Private Shared Sub s_cfgOpcServer_AddedDaItem(sender As Object, e As EventArgsConfigOpcDaItem) Handles s_cfgOpcServer.AddedDaItem
      'AddedDaItem event will be called once each time a new da item gets added (such as during reading from config file)
      'where as UpdatedDaItem event only will be called for the configuration object that is changing, not all objects contained 
      'within the configuration object when loading from a file.  So we need to update items for all changed and become aware
      'of all added items...we want to preserve the time sent to opc data, not modify it to a new time.
      If e Is Nothing OrElse e.Config Is Nothing Then Exit Sub
      ' The command holds the controller and the item configuration. It is sent later by
      ' SendQueuedCommands, in the same order as it was queued.
      QueueCommand(New OpcServerCommandAddDaItem(s_opcServerController, e.Config))
    End Sub

    Private Shared Sub s_cfgOpcServer_UpdatedDaItem(sender As Object, e As EventArgsConfigOpcDaItem) Handles s_cfgOpcServer.UpdatedDaItem
      'queue an update of the changed da item for the OPC server
      If e Is Nothing OrElse e.Config Is Nothing Then Exit Sub
      QueueCommand(New OpcServerCommandUpdateDaItem(s_opcServerController, e.Config))
    End Sub

    Private Shared Sub s_cfgOpcServer_RemovedDaItem(sender As Object, e As EventArgsConfigOpcDaItem) Handles s_cfgOpcServer.RemovedDaItem
    End Sub

#End Region

  End Class

End Namespace
