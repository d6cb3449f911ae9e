' Uploads a list of location names into a LorledorStar instrument over Modbus, registering the
' instrument in the database first if its UID is unknown. Start queues a device-info read; its
' response handler decodes identity and map-version registers, finds or creates the
' ConfigInstrument, and queues a remote-mode command plus a name-count read. The count response
' caps the count, raises the detected-instrument event and queues one register write per two
' characters of each name. Each write response is checked against the shared message queue, and
' the run finishes and stops once that queue is empty.
Imports DortaTra.DataStructures
Imports DortaTra.Database
Imports DortaTra.Database.Instrumentation.Devices
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.DataStructures.Instrumentation.Locations
Imports Instrumentation.Drivers
Imports DortaTra.DataStructures.Instrumentation.Drivers
Imports Instrumentation.Protocols.Lorledor
Imports Instrumentation.Protocols.Modbus
Imports DortaTra.Core

Namespace Locations
Public Class DriverLocationUploadLorledorStar

    Inherits DriverLocationUpload

#Region "Fields"

    Private Const TimeoutSmall As Integer = 500
    Private Const TimeoutMedium As Integer = 1000
    Private Const TimeoutLarge As Integer = 2000
    Private Const MaxRetries = 3                    'Retry three times if fails the first time.

    ''' <summary>
    ''' DeviceAddress, DriverID and a default ModbusMapVersion are set in Start; the map version is
    ''' then overwritten with the value the device reports.
    ''' </summary>
    Private m_msgBuilder As New LorledorStarModbusMsgBuilder

    Private m_cfgInstrument As ConfigInstrument
    Private m_siFirmwareVersion As Short

    Private m_sProductName As String
    ''' <summary>
    ''' Set from bit 3 of register 40050. When true, each name uses 2 registers instead of 4, and
    ''' the name-count cap rises from 200 to 400.
    ''' </summary>
    Private m_bAreLocationNamesHalved As Boolean        'used for apc by mr compatibility
    ''' <summary>
    ''' Holds the device-reported count after capping; it bounds how many names
    ''' SendWriteLocationNamesCommands writes.
    ''' </summary>
    Private m_iLocationNameCount As Integer             'total number of location names in the instrument

    ''' <summary>
    ''' Both handlers are built once, so every queued message for a given step shares the same
    ''' delegate instance.
    ''' </summary>
    Private m_delResponseDeviceInfo As ResponseHandler = New ResponseHandler(AddressOf OnResponseDeviceInfo)
    Private m_delResponseLocations As ResponseHandler = New ResponseHandler(AddressOf OnResponseLocations)

#End Region

#Region "Constructor"

    Public Sub New()

        m_cfgInstrument = Nothing
        m_siFirmwareVersion = &H64        '100
        m_sProductName = String.Empty
        m_bAreLocationNamesHalved = False
        m_iLocationNameCount = 0

    End Sub

#End Region

    ''' <summary>
    ''' Returns False only if the builder is missing or the base start fails. True means the
    ''' device-info request was queued, not that the instrument answered; the rest of the run
    ''' continues in OnResponseDeviceInfo.
    ''' </summary>
    Public Overrides Function Start() As Boolean

        If m_msgBuilder Is Nothing Then Return False
        If Not MyBase.Start() Then Return False

        If m_msgBuilder IsNot Nothing Then
            m_msgBuilder.DeviceAddress = m_iInstrumentAddress
            m_msgBuilder.DriverID = DriverID
            'Set the msg builder to the modbus map version that the driver is currently coded to support.
            m_msgBuilder.ModbusMapVersion = 100S
        End If
        ' Resets per-run state so that values from a previous run cannot gate map-version checks
        ' or the halving logic.
        m_cfgInstrument = Nothing              'this will be filled in later
        m_siFirmwareVersion = &H64        '100
        m_sProductName = String.Empty
        m_bAreLocationNamesHalved = False

        Dim cmdID As LorledorStarModbusMsgCommandID = LorledorStarModbusMsgCommandID.GetDeviceInfo
        QueueMessage(m_msgBuilder.BuildMessage(cmdID), cmdID, 0, MaxRetries, TimeoutSmall, m_delResponseDeviceInfo, Nothing)
        Log(False, False, Strings.LogDataDownloadInstrumentInfo)
        Return True

    End Function

    Private Sub OnResponseDeviceInfo(sender As Object, e As EventArgsDriverMsgResponse)

        If e Is Nothing OrElse e.Message Is Nothing Then Return

        Try
            ' A response of any other type throws here; the exception is caught and logged below,
            ' and no init commands are sent.
            Dim msgApc As DriverMsgResponseModbusReadRegs = CType(e.Message, DriverMsgResponseModbusReadRegs)
            If msgApc.ReadRegisters Is Nothing Then Return
            If msgApc.ReadRegisters.Length <= 0 Then Return

            ' Each converted PLC address is used directly as an index into ReadRegisters, so the
            ' read block is treated as starting at holding register 40001.
            Dim siReg As Integer = 0
            Dim iUid As Integer
            Dim sModel, sProduct As String
            Dim uSerialVersion As Single
            Dim fViewVolume As Single
            Dim units As DataStructures.DataSets.Units

            'get uid
            siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40005)         '40005 
            ' The UID spans two consecutive registers, 40005 and 40006, combined into one integer.
            iUid = ExpressConvert.ShortsToInt(msgApc.ReadRegisters(siReg), msgApc.ReadRegisters(siReg + 1))

            'get product name
            siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40007)         '40007
            sProduct = ExpressConvert.ShortsToStr(msgApc.ReadRegisters, siReg, siReg + 7) 'parse 4 16 bit registers
            m_sProductName = sProduct.Trim

            'get model
            siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40015)   '40015
            sProduct = ExpressConvert.ShortsToStr(msgApc.ReadRegisters, siReg, siReg + 7) 'parse 4 16 bit registers

            sModel = sProduct.Trim

            'get hardware version
            siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40023)    '40023
            ' The raw register value is divided by 100 unless the product is LPC; for example, 250
            ' becomes 2.5.
            uSerialVersion = msgApc.ReadRegisters(siReg)
            If Not (m_sProductName.ToUpper().Equals("LPC")) Then
                uSerialVersion = uSerialVersion / 100
            End If

            'get modbus map version
            siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40001)    '40001
            ' This device-reported version gates the optional fields below, the count query in
            ' SendInitCommands and the byte swap in the name writer.
            m_msgBuilder.ModbusMapVersion = msgApc.ReadRegisters(siReg)

            'get firmware version
            siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40004)    '40004
            m_siFirmwareVersion = msgApc.ReadRegisters(siReg)

            'need to get the view volume
            'if the modbus map version is not valid then default value will be used
            If m_msgBuilder.ModbusMapVersion >= &H8ES Then
                ' Read only at map version &H8E (142) or above. The register is in hundredths, so
                ' 2832 gives 28.32; older maps get 100.
                siReg = 40040      '40040
                siReg = ModbusConvert.PlcAddressToZeroBasedAddress(siReg)
                fViewVolume = msgApc.ReadRegisters(siReg) / 100.0F
            Else
                fViewVolume = 100.0F
            End If

            'need to get the density units
            'default to cfm unless specified otherwise
            units = DataStructures.DataSets.UnitTypes.CubicFeetPerMinute

            If m_msgBuilder.ModbusMapVersion >= &H8DS Then
                ' Read only at map version &H8D (141) or above. An empty or blank string keeps the
                ' cubic-feet-per-minute default.
                siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40041)      '40041
                sProduct = ExpressConvert.ShortsToStr(msgApc.ReadRegisters, siReg, siReg + 1)
                sProduct = sProduct.Trim
                If sProduct.Length > 0 Then
                    units = New DataStructures.DataSets.Units(sProduct)
                End If
            End If

            'Read location name halving from IDC
            m_bAreLocationNamesHalved = False
            If m_msgBuilder.ModbusMapVersion >= &H94S Then
                ' Read only at map version &H94 (148) or above; any nonzero result of the AND with
                ' &H8 sets halving.
                siReg = ModbusConvert.PlcAddressToZeroBasedAddress(40050)    '40050
                If msgApc.ReadRegisters(siReg) And &H8S Then
                    m_bAreLocationNamesHalved = True
                End If
            End If

            'The following should try to find an existing instrument from the database 
            'if the instrument is not registered in the database DortaTra would add the instrument to the database

            m_cfgInstrument = InstrumentServices.Items.Item(iUid)
            'if the instrument does not exist in the database, then insert
            If m_cfgInstrument Is Nothing Then
                ' A new instrument gets NeverDownloadedDate, and the view volume is applied only
                ' here, so an existing instrument keeps its stored values. If Add fails, the
                ' handler exits before SendInitCommands and the run goes no further from here.
                m_cfgInstrument = New ConfigInstrument(iUid, sModel, InstrumentServices.MakeName(sModel), ConfigInstrument.NeverDownloadedDate, CSng(uSerialVersion), units)
                If m_cfgInstrument Is Nothing Then Exit Sub
                m_cfgInstrument.ViewVolume = fViewVolume
                If Not InstrumentServices.Items.Add(m_cfgInstrument) Then Exit Sub
            End If

            ' Reached both for an instrument already known and for one just added.
            SendInitCommands()

        Catch ex As Exception
            Logging.DiagnosticServices.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Handles both the name-count read and every name-write response. The command ID comes from
    ''' the tag attached to the sent command.
    ''' </summary>
    Private Sub OnResponseLocations(sender As Object, e As EventArgsDriverMsgResponse)

        If e Is Nothing OrElse e.Message Is Nothing Then Return
        If e.Message.CommandSent Is Nothing Then Return
        If e.Message.CommandSent.Tag Is Nothing Then Return

        Try
            Dim loc As DriverMsgTagLocationUpload = CType(e.Message.CommandSent.Tag, DriverMsgTagLocationUpload)
            Dim strLog As String
            Dim siData As Int16()

            If TypeOf e.Message Is DriverMsgResponseModbusReadRegs Then
                Dim msgReadRegs As DriverMsgResponseModbusReadRegs = CType(e.Message, DriverMsgResponseModbusReadRegs)
                siData = msgReadRegs.ReadRegisters
            Else
                ' Write responses carry no register data. siData is only read for
                ' GetLocationNameCount.
                siData = Nothing
            End If

            Select Case CType(loc.CommandID, LorledorStarModbusMsgCommandID)

                Case LorledorStarModbusMsgCommandID.GetLocationNameCount
                    ' Only read responses carry data; a write response arriving with this command
                    ' ID would make siData Nothing and throw, which is caught below.
                    m_iLocationNameCount = siData(0)

                    If m_bAreLocationNamesHalved Then
                        ' Caps the device value, so 450 becomes 400 when halved and 200 otherwise.
                        m_iLocationNameCount = Math.Min(m_iLocationNameCount, 400)
                    Else
                        m_iLocationNameCount = Math.Min(m_iLocationNameCount, 200)
                    End If
                    ' Characters per name reported in the event: 8, or 4 when halved, matching two
                    ' characters per register in the writer.
                    Dim iLength As Integer = 8

                    'if names are halved then divide length by 2
                    If m_bAreLocationNamesHalved Then
                        iLength = iLength \ 2
                    End If


                    'Size of the screen for location names
                    RaiseDetectedInstrumentEvent(New EventArgsDetectInstrument(m_cfgInstrument, m_iInstrumentAddress, 0, m_iLocationNameCount, iLength))

                    'only write to LORLEDOR database if there are location names to write
                    If m_iLocationNameCount > 0 Then
                        Log(False, False, Strings.LogLocationUploadUploadingLocationNames)

                        'log a initial line of "downloading LORLEDOR location"
                        If m_cfgInstrument IsNot Nothing Then
                            strLog = Strings.LogLocationUploadStarted
                            strLog = String.Format(strLog, m_cfgInstrument.Name)
                            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.InstrumentUpload, strLog, False)
                        End If

                        'delete everything and then add name
                        SendWriteLocationNamesCommands()

                        'nothing was queued, so no write response will arrive to end the run
                        If m_qMessages.Count <= 0 Then
                            ' Covers the case where every name was empty or none fit the count, so
                            ' nothing else would end the run.
                            OnFinished()
                            Me.Stop()
                        End If

                    Else
                        ' A count of zero stops the driver without writing anything or calling
                        ' OnFinished.
                        Me.Stop()
                    End If

                Case LorledorStarModbusMsgCommandID.SetLocationName

                    ' Runs once per acknowledged register write. An empty queue means the last
                    ' queued write has been answered.
                    UpdateDriverStatus()

                    If m_qMessages.Count <= 0 Then
                        If m_colLocationNames IsNot Nothing Then
                            strLog = Strings.LogLocationUploadFinished
                            ' The logged figure is the size of the name collection, not the number
                            ' of names actually written.
                            strLog = String.Format(strLog, m_colLocationNames.Count.ToString)
                            DortaTra.Database.Database.LogServices.Write(Logging.LogEntryType.InstrumentUpload, strLog, False)
                        End If
                        OnFinished()
                        Me.Stop()

                    End If

            End Select

        Catch ex As Exception
            Logging.DiagnosticServices.Log(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Estimates progress as the share of the expected write messages that have left the queue.
    ''' </summary>
    Public Overrides Function PercentUploaded() As Integer

        If m_qMessages Is Nothing OrElse m_colLocationNames Is Nothing Then
            Return 0
        End If

        Dim iStepSize As Integer = 4
        Dim iTotalMsgs As Integer

        'account for names being halved inside the LORLEDOR
        If m_bAreLocationNamesHalved Then
            iStepSize = iStepSize \ 2
        End If

        ' Expected writes are registers per name times the number of names, 4 each or 2 when
        ' halved.
        iTotalMsgs = iStepSize * (m_colLocationNames.Count)
        If iTotalMsgs <= 0 Then Return 0
        ' With 10 names, not halved, and 30 messages still queued: (40 - 30) * 100 \ 40 = 25.
        Return (iTotalMsgs - m_qMessages.Count) * 100 \ iTotalMsgs

    End Function

    Public Overrides Function HandleMessage(msg As DriverMsg) As Boolean

        If msg Is Nothing Then Return False

        If TypeOf msg Is DriverMsgResponseModbusException Then

            'need to unlock the UI
            Dim modError As DriverMsgResponseModbusException = CType(msg, DriverMsgResponseModbusException)
            ' A Modbus exception is routed through OnTimeout with the failed command, so it
            ' follows the same path as an unanswered request. Returning True keeps the base
            ' handler from also processing it.
            OnTimeout(New DriverMsgTimeout(msg.DriverID, msg.Tag, modError.CommandSent))
            Return True

        End If

        Return MyBase.HandleMessage(msg)

    End Function

    ''' <summary>
    ''' Remote mode is queued first with no response handler, so its reply triggers nothing, and the
    ''' count query follows it in queue order.
    ''' </summary>
    Private Sub SendInitCommands()

        If m_msgBuilder Is Nothing Then Return
        Dim cmdID As LorledorStarModbusMsgCommandID

        UpdateDriverState(DriverState.Running)

        cmdID = LorledorStarModbusMsgCommandID.SetModeRemote
        QueueMessage(m_msgBuilder.BuildMessage(cmdID), cmdID, 0, MaxRetries, TimeoutMedium, Nothing, Nothing)

        m_iLocationNameCount = 0

        ' Only map version &H8A (138) or above gets the count query. Older devices are reported
        ' with zero names and a zero name length, and the driver stops.
        If m_msgBuilder.ModbusMapVersion >= &H8AS Then

            cmdID = LorledorStarModbusMsgCommandID.GetLocationNameCount
            QueueMessage(m_msgBuilder.BuildMessage(cmdID), cmdID, 0, MaxRetries, TimeoutSmall, m_delResponseLocations, Nothing)

        Else

            'add any other devices that do not support the current modbus map version
            RaiseDetectedInstrumentEvent(New EventArgsDetectInstrument(m_cfgInstrument, m_iInstrumentAddress, 0, 0, 0))
            Me.Stop()

        End If

    End Sub

    Private Sub SendWriteLocationNamesCommands()

        If m_colLocationNames Is Nothing Then Return
        If m_msgBuilder Is Nothing Then Return
        If m_cfgInstrument Is Nothing Then Return

        Dim siLength As Integer = 4
        Dim msgApc As DriverMsgCommandModbusWriteReg
        Dim iModbusAddress As Integer
        Dim val As Int16
        Dim i As Integer
        Dim j As Integer
        Dim cmdID As LorledorStarModbusMsgCommandID
        Dim strLocationName As String

        'account for names being halved inside the LORLEDOR
        If m_bAreLocationNamesHalved Then
            siLength = siLength \ 2
        End If

        cmdID = LorledorStarModbusMsgCommandID.SetLocationName

        ' Writes at most as many names as both the collection and the capped device count allow;
        ' names beyond that are dropped.
        For i = 0 To Math.Min(m_colLocationNames.Count, m_iLocationNameCount) - 1

            strLocationName = m_colLocationNames(i)
            If String.IsNullOrEmpty(strLocationName) Then Continue For
            ' Names are cut to two characters per register, so "WAREHOUSE1" becomes "WAREHOUS", or
            ' "WARE" when halved.
            If strLocationName.Length > siLength * 2 Then
                strLocationName = strLocationName.Remove(siLength * 2)
            End If

            For j = 0 To siLength - 1

                ' Each register packs the two characters at positions j*2 and j*2+1 of the name.
                val = ExpressConvert.StrToShorts(strLocationName, j * 2, j * 2 + 1)(0)
                If m_sProductName.ToUpper = "APC" OrElse m_sProductName.ToUpper = "PARTICLE" Then
                    If m_cfgInstrument.Model.ToLower.IndexOf("solair") >= 0 AndAlso
                        &HFAS = m_siFirmwareVersion AndAlso       '250
                        &H8AS = m_msgBuilder.ModbusMapVersion Then
                        ' The bytes are swapped only for an APC or PARTICLE product whose model
                        ' contains "solair", running firmware &HFA with map version &H8A.
                        val = ExpressConvert.SwapBytes(val)
                    End If
                End If

                ' Names occupy consecutive blocks from 40200; name 3 uses 40212–40215, or
                ' 40206–40207 when halved.
                iModbusAddress = 40200 + j + (i * siLength)        '40200
                msgApc = New DriverMsgCommandModbusWriteReg(DriverID,
                                                            Nothing,
                                                            CShort(m_msgBuilder.DeviceAddress),
                                                            iModbusAddress,
                                                            val)

                ' Every register is its own queued write, and PercentUploaded measures progress by
                ' these messages leaving m_qMessages.
                QueueMessage(msgApc, cmdID, 0, MaxRetries, TimeoutSmall, m_delResponseLocations, Nothing)

            Next j

        Next i

    End Sub

End Class
End Namespace
