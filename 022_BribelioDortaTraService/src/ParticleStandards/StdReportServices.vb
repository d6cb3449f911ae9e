' Keeps an in-memory collection of particle standard reports in step with the particle_std_report
' table and its two child tables, one for locations and one for particle sizes. Init fills the
' collection from the database. After that, handlers on the collection's events write the inserts
' and deletes, and Update writes edits back. Reports are named per owner as "owner full name:
' report name", which IsNameUnique checks and LogChanges uses in its audit entries. A shared
' constructor subscribes to user events, so a user rename re-announces every report and a removed
' user's reports are dropped.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Globalization
Imports DortaTra.Core
Imports DortaTra.Core.Strings
Imports DortaTra.Database.Database
Imports DortaTra.Database.Database.DatabaseServices
Imports DortaTra.DataStructures.DataSets
Imports Bribelio.DortaTra.Service.ParticleStandards.StdServices

Namespace ParticleStandards

	Public Class StdReportServices

		''' <summary>
		''' Raised with no sender after the live collection finishes adding a report, passing on the
		''' collection's own event args.
		''' </summary>
		Public Shared Event AddedStdReport As EventHandler(Of EventArgsStdReport)

		''' <summary>
		''' Raised after a successful Update, and once for every report whenever any user is
		''' modified.
		''' </summary>
		Public Shared Event ModifiedStdReport As EventHandler(Of EventArgsStdReport)

		''' <summary>
		''' Raised only after the report row and its child rows have been sent DELETE statements.
		''' </summary>
		Public Shared Event RemovedStdReport As EventHandler(Of EventArgsStdReport)

		''' <summary>
		''' Replaces the collection with every report row, sorted by name, and loads each report's
		''' locations and particle sizes. If the select returns no reader, the method exits and the
		''' collection stays empty.
		''' </summary>
		Public Shared Sub Init()

			' Reset
			m_colReports = New ConfigStdReportCollection

			' Initialize
			Dim cfgReports As ConfigStdReportCollection
			Dim cfgReport As ConfigStdReport
			Dim data As IDataReader
			Dim sSql As String

			sSql = "SELECT id, owner_id, is_public, name, static_start_time, static_end_time, standard_type, class_level, room_area, room_area_units, room_air_flow, room_status, operator, test_date FROM particle_std_report ORDER BY name"
			data = DB.Main.SqlSelect(sSql)
			If data Is Nothing Then Exit Sub

			' Rows are added to a local collection, not the WithEvents field, so its AddingItem
			' handler does not insert the loaded reports again. The local collection only becomes
			' the live one, with handlers attached, at the end of Init.
			cfgReports = New ConfigStdReportCollection
			If cfgReports IsNot Nothing Then

				Do While data.Read
					cfgReport = New ConfigStdReport
					If cfgReport Is Nothing Then Continue Do
					cfgReport.StdReportID = data.GetInt32(0)
					cfgReport.OwnerID = data.GetInt32(1)
					' is_public is read as a byte, and CBool turns any nonzero value into True.
					cfgReport.IsPublic = CBool(data.GetByte(2))
					cfgReport.Name = data.GetString(3)
					cfgReport.StartTime = data.GetDateTime(4)
					cfgReport.EndTime = data.GetDateTime(5)
					cfgReport.StandardType = data.GetString(6)
					' The stored class_level text is interpreted through the report's standard
					' type, so StandardType must be set before this line.
					cfgReport.ClassLevel = MakeClassLevel(cfgReport.StandardType, data.GetString(7))
					cfgReport.RoomArea = data.GetDouble(8)
					cfgReport.RoomAreaUnits = New Units(data.GetString(9))
					' The stored bytes are cast straight to the enum values, matching how Update
					' and the insert handler write them as numbers.
					cfgReport.RoomAirFlow = CType(data.GetByte(10), RoomAirFlow)
					cfgReport.RoomStatus = CType(data.GetByte(11), RoomStatus)
					cfgReport.OperatorName = data.GetString(12)
					cfgReport.TestDate = data.GetDateTime(13)
					' Child rows are looked up by StdReportID, so the ID must be assigned before
					' these calls.
					LoadLocations(cfgReport)
					LoadParticleSizes(cfgReport)
					' Flags are cleared last so that a freshly loaded report is not treated as new
					' or edited by a later Update.
					cfgReport.IsNew = False
					cfgReport.WasModified = False
					cfgReports.Add(cfgReport)
				Loop

			End If

			' Clean Up
			data.Close()
			data.Dispose()

			' Apply
			m_colReports = cfgReports

		End Sub

		''' <summary>
		''' Writes the cached report with this ID back to its row, then its child rows, then clears
		''' its flags and raises ModifiedStdReport. Returns False if the ID is not in the collection
		''' or the UPDATE affects no rows. In either case the children are not written and no event
		''' is raised.
		''' </summary>
		Public Shared Function Update(iStdReportID As Integer) As Boolean

			' Initialize
			Dim cfgReport As ConfigStdReport
			Dim sSql As String

			cfgReport = m_colReports.Item(iStdReportID)
			If cfgReport Is Nothing Then Return False

			' Values are formatted through DB.Main.Convert, except the two enums, which are
			' written as their integer values. The WHERE clause uses the cached ID, so a report
			' that never got an ID from the insert lookup updates nothing and returns False.
			sSql = "UPDATE particle_std_report SET owner_id = " + cfgReport.OwnerID.ToString +
				", is_public = " + DB.Main.Convert.BoolToSql(cfgReport.IsPublic) +
				", name = " + DB.Main.Convert.StringToSql(cfgReport.Name) +
				", static_start_time = " + DB.Main.Convert.DateTimeToSql(cfgReport.StartTime) +
				", static_end_time = " + DB.Main.Convert.DateTimeToSql(cfgReport.EndTime) +
				", standard_type = " + DB.Main.Convert.StringToSql(cfgReport.StandardType) +
				", class_level = " + DB.Main.Convert.StringToSql(cfgReport.ClassLevel.Type) +
				", room_area = " + DB.Main.Convert.FloatToSql(cfgReport.RoomArea) +
				", room_area_units = " + DB.Main.Convert.StringToSql(cfgReport.RoomAreaUnits.TypeString) +
				", room_air_flow = " + CType(cfgReport.RoomAirFlow, Integer).ToString +
				", room_status = " + CType(cfgReport.RoomStatus, Integer).ToString +
				", operator = " + DB.Main.Convert.StringToSql(cfgReport.OperatorName) +
				", test_date = " + DB.Main.Convert.DateTimeToSql(cfgReport.TestDate) +
				" WHERE id = " + cfgReport.StdReportID.ToString

			' Execute
			If DB.Main.SqlExecute(sSql) <= 0 Then Return False

			' Update Locations
			UpdateLocations(cfgReport)

			' Update Particle Sizes
			UpdateParticleSizes(cfgReport)

			' Change Status
			cfgReport.IsNew = False
			' Child updates run before this point, and their results are not checked, so True
			' means only that the main row was updated.
			cfgReport.WasModified = False

			' Notify of Modification
			RaiseEvent ModifiedStdReport(Nothing, New EventArgsStdReport(cfgReport))

			' Return back to actor
			Return True

		End Function

		''' <summary>
		''' A private constructor keeps the class from being instantiated, so all access goes
		''' through shared members.
		''' </summary>
		Private Sub New()
		End Sub

		''' <summary>
		''' Runs once before the class is first used. The handlers it attaches stay subscribed for
		''' the life of the application.
		''' </summary>
		Shared Sub New()
			AddHandler UserServices.ModifiedUser, AddressOf UserServices_ModifiedUser
			AddHandler UserServices.RemovedUser, AddressOf UserServices_RemovedUser
		End Sub

		''' <summary>
		''' WithEvents lets the Handles clauses below bind to whatever collection this field holds.
		''' Assigning a new collection moves the handlers to it.
		''' </summary>
		Private Shared WithEvents m_colReports As New ConfigStdReportCollection()

		''' <summary>
		''' This is the live collection, so adding or removing reports through it fires the handlers
		''' that write to the database.
		''' </summary>
		Public Shared ReadOnly Property Items As ConfigStdReportCollection
			Get
				Return m_colReports
			End Get
		End Property

		''' <summary>
		''' Delegates to the overload using the report's name and owner, and returns an empty string
		''' for a null report.
		''' </summary>
		Public Shared Function BuildUniqueName(cfgReport As ConfigStdReport) As String

			' Initialize
			If cfgReport Is Nothing Then Return String.Empty

			' Return back to actor
			Return BuildUniqueName(cfgReport.Name, cfgReport.OwnerID)

		End Function

		''' <summary>
		''' Joins the owner's full name and the report name with ": ", for example "Lab Admin" and
		''' "Bay 3" give "Lab Admin: Bay 3". Returns an empty string when the owner is not found, or
		''' when the report name or owner name is null or empty.
		''' </summary>
		Public Shared Function BuildUniqueName(sReportName As String, iOwnerID As Integer) As String

			' Initialize
			Dim cfgUser As ConfigUser

			' Check
			cfgUser = UserServices.Items.Item(iOwnerID)
			If cfgUser Is Nothing Then Return String.Empty
			If sReportName Is Nothing Then Return String.Empty
			If sReportName.Length <= 0 OrElse cfgUser.NameFull.Length <= 0 Then Return String.Empty

			' Return back to actor
			Return cfgUser.NameFull + ": " + sReportName

		End Function

		''' <summary>
		''' Compares names case-insensitively against every report's built name, skipping the report
		''' whose ID equals iIgnoreStdReportID so an edited report does not clash with itself. If
		''' the built name is empty, any report whose own built name is also empty counts as a clash
		''' and makes this return False.
		''' </summary>
		Public Shared Function IsNameUnique(sReportName As String, iOwnerID As Integer, iIgnoreStdReportID As Integer) As Boolean

			' Initialize
			Dim sUniqueName As String
			Dim cfgReport As ConfigStdReport

			' Build
			sUniqueName = BuildUniqueName(sReportName, iOwnerID).ToLower

			' Search
			For Each cfgReport In Items
				If cfgReport Is Nothing Then Continue For
				If iIgnoreStdReportID = cfgReport.StdReportID Then Continue For
				' ToLower uses the current culture on both sides, so both names are lowered the
				' same way.
				If BuildUniqueName(cfgReport).ToLower.Equals(sUniqueName) Then Return False
			Next

			' Return back to actor
			Return True

		End Function

		''' <summary>
		''' Writes one Modify log entry for each field, location or particle size that differs
		''' between two snapshots of the same report. Nothing is logged if either snapshot is null,
		''' the IDs differ, either owner is unknown, the new standard has no rules, or the new
		''' unique name is empty.
		''' </summary>
		Public Shared Sub LogChanges(cfgReportNew As ConfigStdReport, cfgReportOld As ConfigStdReport)

			' Check
			If cfgReportNew Is Nothing Then Exit Sub
			If cfgReportOld Is Nothing Then Exit Sub
			If cfgReportNew.StdReportID <> cfgReportOld.StdReportID Then Exit Sub

			' Initialize
			Dim cfgUserNew As ConfigUser = UserServices.Items.Item(cfgReportNew.OwnerID)
			Dim cfgUserOld As ConfigUser = UserServices.Items.Item(cfgReportOld.OwnerID)
			If cfgUserNew Is Nothing Then Exit Sub
			If cfgUserOld Is Nothing Then Exit Sub
			Dim rules As StdRules = StdServices.StandardRules(cfgReportNew.StandardType)
			If rules Is Nothing Then Exit Sub
			Dim sUniqueName As String = BuildUniqueName(cfgReportNew)
			If sUniqueName.Length <= 0 Then Exit Sub

			Dim sFormatter As String
			Dim sText As String

			' Config Changes

			If Not cfgReportNew.Name.Equals(cfgReportOld.Name) Then
				sFormatter = LogStdReportNameChanged
				' The old name is built from the old snapshot, owner included, so a combined
				' rename and owner change shows both old parts.
				sText = String.Format(sFormatter, BuildUniqueName(cfgReportOld), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.OwnerID = cfgReportOld.OwnerID Then
				sFormatter = LogStdReportOwnerChanged
				sText = String.Format(sFormatter, cfgUserOld.NameFull, cfgUserNew.NameFull, sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.IsPublic = cfgReportOld.IsPublic Then
				sFormatter = LogStdReportPublicAccessChanged
				' The format string receives 1 for public and -1 for not public rather than a
				' word.
				sText = String.Format(sFormatter, Eval.IIf(cfgReportNew.IsPublic, 1, -1), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.StartTime.Equals(cfgReportOld.StartTime) Then
				' Uses the culture's short date followed by a 24-hour time, for example
				' "dd/MM/yyyy HH:mm:ss" under a culture whose short date is "dd/MM/yyyy".
				sFormatter = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss"
				sText = String.Format(LogStdReportStartTimeChanged, cfgReportOld.StartTime.ToString(sFormatter), cfgReportNew.StartTime.ToString(sFormatter), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.EndTime.Equals(cfgReportOld.EndTime) Then
				sFormatter = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss"
				sText = String.Format(LogStdReportEndTimeChanged, cfgReportOld.EndTime.ToString(sFormatter), cfgReportNew.EndTime.ToString(sFormatter), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.StandardType.Equals(cfgReportOld.StandardType) Then
				sFormatter = LogStdReportStandardChanged
				sText = String.Format(sFormatter, StdServices.GetStandardName(cfgReportOld.StandardType), StdServices.GetStandardName(cfgReportNew.StandardType), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If cfgReportNew.ClassLevel IsNot Nothing Then 'ClassLevel is only applicable to ISO Standards.  This check is necessary when working with the default report (all standards).
				' Equals is called on the new ClassLevel, so a null old value counts as a change,
				' and its name is logged as an empty string.
				If Not cfgReportNew.ClassLevel.Equals(cfgReportOld.ClassLevel) Then
					sFormatter = LogStdReportClassChanged
					sText = String.Format(sFormatter, If(cfgReportOld.ClassLevel IsNot Nothing, cfgReportOld.ClassLevel.Name, String.Empty), cfgReportNew.ClassLevel.Name, sUniqueName)
					LogServices.Write(LogEntryType.Modify, sText, False)
				End If
			End If

			If Not cfgReportNew.RoomArea.Equals(cfgReportOld.RoomArea) Then
				sFormatter = LogStdReportRoomAreaChanged
				' "0.0##" keeps at least one and at most three decimals, for example 12 becomes
				' "12.0", 12.5 becomes "12.5" and 12.34567 becomes "12.346".
				sText = String.Format(sFormatter, cfgReportOld.RoomArea.ToString("0.0##"), cfgReportNew.RoomArea.ToString("0.0##"), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.RoomAreaUnits.Equals(cfgReportOld.RoomAreaUnits) Then
				sFormatter = LogStdReportRoomAreaUnitsChanged
				sText = String.Format(sFormatter, cfgReportOld.RoomAreaUnits.NameShort, cfgReportNew.RoomAreaUnits.NameShort, sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.RoomAirFlow = cfgReportOld.RoomAirFlow Then
				sFormatter = LogStdReportRoomAirFlowChanged
				' Each side's name is resolved with its own standard type, since the same enum
				' value can have a different name under another standard.
				sText = String.Format(sFormatter, StdServices.GetRoomAirFlowName(cfgReportOld.StandardType, cfgReportOld.RoomAirFlow), StdServices.GetRoomAirFlowName(cfgReportNew.StandardType, cfgReportNew.RoomAirFlow), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			If Not cfgReportNew.RoomStatus = cfgReportOld.RoomStatus Then
				sFormatter = LogStdReportRoomStatusChanged
				' The header name comes from the new standard's rules and fills the first slot of
				' the format string.
				sText = String.Format(sFormatter, rules.RoomStatusHeaderName, StdServices.GetRoomStatusName(cfgReportOld.StandardType, cfgReportOld.RoomStatus), StdServices.GetRoomStatusName(cfgReportNew.StandardType, cfgReportNew.RoomStatus), sUniqueName)
				LogServices.Write(LogEntryType.Modify, sText, False)
			End If

			' Location Changes
			If cfgReportNew.Locations IsNot Nothing AndAlso cfgReportOld.Locations IsNot Nothing Then

				Dim cfgLocation As ConfigStdReportLocation

				' Additions are locations whose LocationID is absent from the old list. The next
				' loop finds removals the other way round. Row IDs are not compared.
				For Each cfgLocation In cfgReportNew.Locations
					If cfgLocation Is Nothing Then Continue For
					If cfgReportOld.Locations.GetByLocationID(cfgLocation.LocationID) Is Nothing Then
						sFormatter = LogStdReportAddedLocation
						sText = String.Format(sFormatter, cfgLocation.LocationName, sUniqueName)
						LogServices.Write(LogEntryType.Modify, sText, False)
					End If
				Next

				For Each cfgLocation In cfgReportOld.Locations
					If cfgLocation Is Nothing Then Continue For
					If cfgReportNew.Locations.GetByLocationID(cfgLocation.LocationID) Is Nothing Then
						sFormatter = LogStdReportRemovedLocation
						sText = String.Format(sFormatter, cfgLocation.LocationName, sUniqueName)
						LogServices.Write(LogEntryType.Modify, sText, False)
					End If
				Next

			End If

			' Particle Size Changes
			If cfgReportNew.ParticleSizes IsNot Nothing AndAlso cfgReportOld.ParticleSizes IsNot Nothing Then

				Dim cfgParticleSize As ConfigStdReportParticleSize

				' Particle sizes are matched by their data type, so each direction logs only the
				' types that appear on one side.
				For Each cfgParticleSize In cfgReportNew.ParticleSizes
					If cfgParticleSize Is Nothing Then Continue For
					If cfgReportOld.ParticleSizes.GetByDataType(cfgParticleSize.ParticleSize) Is Nothing Then
						sFormatter = LogStdReportAddedParticleSize
						sText = String.Format(sFormatter, cfgParticleSize.ParticleSize.Name, sUniqueName)
						LogServices.Write(LogEntryType.Modify, sText, False)
					End If
				Next

				For Each cfgParticleSize In cfgReportOld.ParticleSizes
					If cfgParticleSize Is Nothing Then Continue For
					If cfgReportNew.ParticleSizes.GetByDataType(cfgParticleSize.ParticleSize) Is Nothing Then
						sFormatter = LogStdReportRemovedParticleSize
						sText = String.Format(sFormatter, cfgParticleSize.ParticleSize.Name, sUniqueName)
						LogServices.Write(LogEntryType.Modify, sText, False)
					End If
				Next

			End If

		End Sub

		''' <summary>
		''' Reloads a report's location rows into its Locations list, clearing the list first so
		''' repeated loads do not duplicate entries. A row that throws while being read is logged
		''' and skipped, and the rest still load. Returns False only if the report or list is
		''' missing or the select fails.
		''' </summary>
		Private Shared Function LoadLocations(cfgReport As ConfigStdReport) As Boolean

			' Check
			If cfgReport Is Nothing Then Return False
			If cfgReport.Locations Is Nothing Then Return False
			cfgReport.Locations.Clear()

			' Initialize
			Dim cfgLocation As ConfigStdReportLocation
			Dim data As IDataReader
			Dim sSql As String

			sSql = "SELECT id, location_id FROM particle_std_report_location WHERE std_report_id = " + cfgReport.StdReportID.ToString
			data = DB.Main.SqlSelect(sSql)
			If data Is Nothing Then Return False
			Do While data.Read
				Try
					cfgLocation = New ConfigStdReportLocation
					If cfgLocation Is Nothing Then Continue Do
					cfgLocation.ID = data.GetInt32(0)
					cfgLocation.LocationID = data.GetInt32(1)
					cfgLocation.StdReportID = cfgReport.StdReportID
					cfgReport.Locations.Add(cfgLocation)
					' Flags are cleared after Add so that loaded rows are not written back by
					' UpdateLocations as new.
					cfgLocation.IsNew = False
					cfgLocation.WasModified = False
				Catch ex As Exception
					DiagnosticServices.Log(ex)
				End Try
			Loop

			' Clean Up
			data.Close()
			data.Dispose()

			' Return back to actor
			Return True

		End Function

		''' <summary>
		''' Works like LoadLocations for the particle size table. Each stored string is turned into
		''' a DataType, and a row that fails is logged and skipped.
		''' </summary>
		Private Shared Function LoadParticleSizes(cfgReport As ConfigStdReport) As Boolean

			' Check
			If cfgReport Is Nothing Then Return False
			If cfgReport.ParticleSizes Is Nothing Then Return False
			cfgReport.ParticleSizes.Clear()

			' Initialize
			Dim cfgParticleSize As ConfigStdReportParticleSize
			Dim data As IDataReader
			Dim sSql As String

			sSql = "SELECT id, particle_size FROM particle_std_report_particle_size WHERE std_report_id = " + cfgReport.StdReportID.ToString
			data = DB.Main.SqlSelect(sSql)
			If data Is Nothing Then Return False
			Do While data.Read
				Try
					cfgParticleSize = New ConfigStdReportParticleSize
					If cfgParticleSize Is Nothing Then Continue Do
					cfgParticleSize.ID = data.GetInt32(0)
					cfgParticleSize.ParticleSize = New DataType(data.GetString(1))
					cfgParticleSize.StdReportID = cfgReport.StdReportID
					cfgReport.ParticleSizes.Add(cfgParticleSize)
					cfgParticleSize.IsNew = False
					cfgParticleSize.WasModified = False
				Catch ex As Exception
					DiagnosticServices.Log(ex)
				End Try
			Loop

			' Clean Up
			data.Close()
			data.Dispose()

			' Return back to actor
			Return True

		End Function

		''' <summary>
		''' Applies pending location changes in three steps. It deletes the queued removals by row
		''' ID, inserts the new ones, and updates the modified ones. The removal queue is cleared so
		''' a later call does not repeat the deletes. Statement results are not checked, and the
		''' method returns True whenever the report and list exist.
		''' </summary>
		Private Shared Function UpdateLocations(cfgReport As ConfigStdReport) As Boolean

			' Check
			If cfgReport Is Nothing Then Return False
			If cfgReport.Locations Is Nothing Then Return False

			' Initialize
			Dim cfgLocation As ConfigStdReportLocation
			Dim data As IDataReader
			Dim sSql As String

			If cfgReport.RemovedLocations IsNot Nothing Then
				For Each cfgLocation In cfgReport.RemovedLocations
					If cfgLocation Is Nothing Then Continue For
					sSql = "DELETE FROM particle_std_report_location WHERE id = " + cfgLocation.ID.ToString
					DB.Main.SqlExecute(sSql)
				Next
				cfgReport.RemovedLocations.Clear()
			End If

			For Each cfgLocation In cfgReport.Locations
				If cfgLocation Is Nothing Then Continue For
				If cfgLocation.IsNew Then
					' The insert uses the location's own StdReportID, so it has to match the
					' parent report's ID for the row to link correctly.
					sSql = "INSERT INTO particle_std_report_location (std_report_id, location_id) VALUES (" + cfgLocation.StdReportID.ToString + ", " + cfgLocation.LocationID.ToString + ")"
					DB.Main.SqlExecute(sSql)
					' The new row's ID is read back by report and location pair. If that pair
					' appears more than once, whichever row the reader returns first supplies the
					' ID.
					sSql = "SELECT id FROM particle_std_report_location WHERE std_report_id = " + cfgLocation.StdReportID.ToString + " AND location_id = " + cfgLocation.LocationID.ToString
					data = DB.Main.SqlSelect(sSql)
					If data IsNot Nothing Then
						If data.Read Then
							cfgLocation.ID = data.GetInt32(0)
						End If
						data.Close()
						data.Dispose()
					End If
				ElseIf cfgLocation.WasModified Then
					sSql = "UPDATE particle_std_report_location SET location_id = " + cfgLocation.LocationID.ToString + " WHERE id = " + cfgLocation.ID.ToString
					DB.Main.SqlExecute(sSql)
				End If
				' Flags are cleared for every entry, including one whose ID lookup returned
				' nothing.
				cfgLocation.IsNew = False
				cfgLocation.WasModified = False
			Next
			Return True

		End Function

		''' <summary>
		''' Works like UpdateLocations for particle sizes. The size is stored as its type string,
		''' and a new row's ID is read back by report and type string.
		''' </summary>
		Private Shared Function UpdateParticleSizes(cfgReport As ConfigStdReport) As Boolean

			' Check
			If cfgReport Is Nothing Then Return False
			If cfgReport.ParticleSizes Is Nothing Then Return False

			' Initialize
			Dim cfgParticleSize As ConfigStdReportParticleSize
			Dim data As IDataReader
			Dim sSql As String

			If cfgReport.RemovedParticleSizes IsNot Nothing Then
				For Each cfgParticleSize In cfgReport.RemovedParticleSizes
					If cfgParticleSize Is Nothing Then Continue For
					sSql = "DELETE FROM particle_std_report_particle_size WHERE id = " + cfgParticleSize.ID.ToString
					DB.Main.SqlExecute(sSql)
				Next
				cfgReport.RemovedParticleSizes.Clear()
			End If

			For Each cfgParticleSize In cfgReport.ParticleSizes
				If cfgParticleSize Is Nothing Then Continue For
				If cfgParticleSize.IsNew Then
					sSql = "INSERT INTO particle_std_report_particle_size (std_report_id, particle_size) VALUES (" + cfgParticleSize.StdReportID.ToString + ", " + DB.Main.Convert.StringToSql(cfgParticleSize.ParticleSize.TypeString) + ")"
					DB.Main.SqlExecute(sSql)
					sSql = "SELECT id FROM particle_std_report_particle_size WHERE std_report_id = " + cfgParticleSize.StdReportID.ToString + " AND particle_size = " + DB.Main.Convert.StringToSql(cfgParticleSize.ParticleSize.TypeString)
					data = DB.Main.SqlSelect(sSql)
					If data IsNot Nothing Then
						If data.Read Then
							cfgParticleSize.ID = data.GetInt32(0)
						End If
						data.Close()
						data.Dispose()
					End If
				ElseIf cfgParticleSize.WasModified Then
					sSql = "UPDATE particle_std_report_particle_size SET particle_size = " + DB.Main.Convert.StringToSql(cfgParticleSize.ParticleSize.TypeString) + " WHERE id = " + cfgParticleSize.ID.ToString
					DB.Main.SqlExecute(sSql)
				End If
				cfgParticleSize.IsNew = False
				cfgParticleSize.WasModified = False
			Next
			Return True

		End Function

		''' <summary>
		''' Runs as a report is being added to the live collection. It inserts the row, reads back
		''' its ID, and then writes its child rows. If the insert affects no rows, it exits with the
		''' report still marked new and no children written.
		''' </summary>
		Private Shared Sub m_colReports_AddingItem(sender As Object, e As EventArgsStdReport) Handles m_colReports.AddingItem

			' Check
			If e Is Nothing Then Exit Sub
			Dim cfgReport As ConfigStdReport = e.StdReport
			If cfgReport Is Nothing Then Exit Sub

			' Initialize
			Dim data As IDataReader
			Dim sSql As String

			sSql = "INSERT INTO particle_std_report (owner_id, is_public, name, static_start_time, static_end_time, standard_type, class_level, room_area, room_area_units, room_air_flow, room_status, operator, test_date) VALUES (" + cfgReport.OwnerID.ToString + ", " + DB.Main.Convert.BoolToSql(cfgReport.IsPublic) + ", " + DB.Main.Convert.StringToSql(cfgReport.Name) + ", " + DB.Main.Convert.DateTimeToSql(cfgReport.StartTime) + ", " + DB.Main.Convert.DateTimeToSql(cfgReport.EndTime) + ", " + DB.Main.Convert.StringToSql(cfgReport.StandardType) + ", " + DB.Main.Convert.StringToSql(cfgReport.ClassLevel.Type) + ", " + DB.Main.Convert.FloatToSql(cfgReport.RoomArea) + ", " + DB.Main.Convert.StringToSql(cfgReport.RoomAreaUnits.TypeString) + ", " + CByte(cfgReport.RoomAirFlow).ToString + ", " + CByte(cfgReport.RoomStatus).ToString + ", " + DB.Main.Convert.StringToSql(cfgReport.OperatorName) + ", " + DB.Main.Convert.DateTimeToSql(cfgReport.TestDate) + ")"
			If DB.Main.SqlExecute(sSql) <= 0 Then Exit Sub
			' The ID is found by owner and name, so it relies on that pair matching one row.
			' IsNameUnique can check this before the report is added.
			sSql = "SELECT id FROM particle_std_report WHERE owner_id = " + cfgReport.OwnerID.ToString + " AND name = " + DB.Main.Convert.StringToSql(cfgReport.Name)
			data = DB.Main.SqlSelect(sSql)
			If data IsNot Nothing Then
				If data.Read Then
					cfgReport.StdReportID = data.GetInt32(0)
				End If
				data.Close()
				data.Dispose()
			End If

			' Update Locations
			UpdateLocations(cfgReport)

			' Update Particle Sizes
			UpdateParticleSizes(cfgReport)

			' Change Status
			cfgReport.IsNew = False
			cfgReport.WasModified = False

		End Sub

		''' <summary>
		''' Re-raises the collection's add notification as this class's shared event, passing the
		''' same arguments.
		''' </summary>
		Private Shared Sub m_colReports_AddedItem(sender As Object, e As EventArgsStdReport) Handles m_colReports.AddedItem
			RaiseEvent AddedStdReport(Nothing, e)
		End Sub

		''' <summary>
		''' Deletes the report row and then its location and particle size rows by report ID,
		''' without checking results, then raises RemovedStdReport.
		''' </summary>
		Private Shared Sub m_colReports_RemovedItem(sender As Object, e As EventArgsStdReport) Handles m_colReports.RemovedItem

			' Check
			If e Is Nothing Then Exit Sub
			Dim cfgReport As ConfigStdReport = e.StdReport
			If cfgReport Is Nothing Then Exit Sub

			' Initialize
			Dim sSql As String

			sSql = "DELETE FROM particle_std_report WHERE id = " + cfgReport.StdReportID.ToString
			DB.Main.SqlExecute(sSql)

			sSql = "DELETE FROM particle_std_report_location WHERE std_report_id = " + cfgReport.StdReportID.ToString
			DB.Main.SqlExecute(sSql)

			sSql = "DELETE FROM particle_std_report_particle_size WHERE std_report_id = " + cfgReport.StdReportID.ToString
			DB.Main.SqlExecute(sSql)

			' Notify of Removal
			RaiseEvent RemovedStdReport(Nothing, e)

		End Sub

		''' <summary>
		''' Raises ModifiedStdReport for every report, not only the modified user's, because any
		''' report's unique name may contain that user's name.
		''' </summary>
		Private Shared Sub UserServices_ModifiedUser(sender As Object, e As EventArgsUser)

			' Check
			If e Is Nothing Then Exit Sub
			If e.User Is Nothing Then Exit Sub

			' Notify for Each Standard Report That Has an Owner That Was Modified (Maybe Name Changed)
			Dim cfgReport As ConfigStdReport
			For Each cfgReport In Items
				If cfgReport Is Nothing Then Continue For
				RaiseEvent ModifiedStdReport(Nothing, New EventArgsStdReport(cfgReport))
			Next

		End Sub

		''' <summary>
		''' The removal is delegated to the collection, keyed by the removed user's ID.
		''' </summary>
		Private Shared Sub UserServices_RemovedUser(sender As Object, e As EventArgsUser)

			' Check
			If e Is Nothing Then Exit Sub
			If e.User Is Nothing Then Exit Sub

			' Remove Standard Reports That Belong to Removed User, Raising Appropriate Events
			Items.RemoveByOwner(e.User.UserID)

		End Sub

	End Class

End Namespace
