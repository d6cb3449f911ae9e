' Holds the settings for one particle-standard report: ID and owner, name, standard type and class
' level, room area and units, air flow and status, a start/end window, operator and test date,
' plus the report's location and particle-size collections. Most setters store a value only when
' it differs from the current one, and then set the inherited WasModified flag. The report listens
' to events from both collections. Items being added get this report's ID, and removed or cleared
' items are gathered into matching removed collections, so a caller can later see which children
' were dropped. Changing StdReportID pushes the new ID into every child already held.
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Locations
Imports Bribelio.DortaTra.Service.ParticleStandards

Namespace ParticleStandards

    Public Class ConfigStdReport

        Inherits Global.DortaTra.Core.Config

#Region " Public Constants "
        ''' <summary>
        ''' The Name setter cuts longer values to this many characters.
        ''' </summary>
        Public Const MaxNameLength As Integer = 32
        Public Const MinNameLength As Integer = 1

        Public Const MinRoomArea As Double = 0.001R

#End Region

#Region " Member Variables "

        Private m_iID As Integer = -1
        Private m_iOwnerID As Integer = -1
        Private m_sOperatorName As String
        Private m_bIsPublic As Boolean = False
        Private m_sName As String = String.Empty
        ''' <summary>
        ''' A new report starts with the standard type string of a freshly built
        ''' StdRulesFederal209eFeet instance and with that standard's Class100 level.
        ''' </summary>
        Private m_sStandardType As String = (New Federal.StdRulesFederal209eFeet).StandardTypeString
        Private m_clsLevel As ClassLevel = Federal.ClassLevelFederal209eFeet.Class100
        ''' <summary>
        ''' Zero is the starting area, and the RoomArea setter clamps negative input back to it.
        ''' </summary>
        Private m_dRoomArea As Double = 0.0R
        Private m_unitsRoomArea As Units = UnitTypes.FeetSquared
        Private m_iRoomStatus As RoomStatus = RoomStatus.Operational
        Private m_iRoomAirFlow As RoomAirFlow = RoomAirFlow.Unidirectional
        Private m_dtStaticStartTime As Date
        Private m_dtStaticEndTime As Date
        Private m_dtTestDate As Date

        ''' <summary>
        ''' Declared WithEvents so the Handles clauses below attach to whichever collection instance
        ''' is assigned here, including the ones assigned in Clone.
        ''' </summary>
        Private WithEvents m_colLocations As ConfigStdReportLocationCollection
        Private WithEvents m_colParticleSizes As ConfigStdReportParticleSizeCollection

        ''' <summary>
        ''' These collect children taken out of the live collections, filled only by the RemovedItem
        ''' and Clearing handlers.
        ''' </summary>
        Private m_colLocationsRemoved As ConfigStdReportLocationCollection
        Private m_colParticleSizesRemoved As ConfigStdReportParticleSizeCollection

#End Region

#Region " Constructors "

        Public Sub New()
            With Me
                .m_dtStaticEndTime = DateTime.Now

                ' Subtracts only the seconds component, so the end time drops to the start of the
                ' current minute while milliseconds stay. For example, 10:15:42.350 becomes
                ' 10:15:00.350.
                .m_dtStaticEndTime = .m_dtStaticEndTime.Subtract(New TimeSpan(0, 0, .m_dtStaticEndTime.Second))

                ' The default window covers exactly one day, ending at that truncated time.
                .m_dtStaticStartTime = .m_dtStaticEndTime.Subtract(New TimeSpan(1, 0, 0, 0))

                .m_sOperatorName = String.Empty
                .m_dtTestDate = DateTime.Now

                ' Assigning the WithEvents fields here is what connects the AddingItem,
                ' RemovedItem and Clearing handlers to the live collections.
                .m_colLocations = New ConfigStdReportLocationCollection
                .m_colLocationsRemoved = New ConfigStdReportLocationCollection

                .m_colParticleSizes = New ConfigStdReportParticleSizeCollection
                .m_colParticleSizesRemoved = New ConfigStdReportParticleSizeCollection

            End With
        End Sub

        Public Overrides Function Clone() As Object

            ' A Nothing result from the base clone is passed straight back to the caller.
            Dim cfgOut As ConfigStdReport = CType(MyBase.Clone(), ConfigStdReport)

            If cfgOut Is Nothing Then
                Return Nothing
            End If

            With cfgOut

                ' Each of the four collections is replaced with its own clone. Assigning through
                ' the copy's WithEvents fields attaches the copy's handlers, not this instance's,
                ' to those cloned collections.
                .m_colLocations = CType(Me.m_colLocations.Clone(), ConfigStdReportLocationCollection)
                .m_colLocationsRemoved = CType(Me.m_colLocationsRemoved.Clone(), ConfigStdReportLocationCollection)
                .m_colParticleSizes = CType(Me.m_colParticleSizes.Clone(), ConfigStdReportParticleSizeCollection)
                .m_colParticleSizesRemoved = CType(Me.m_colParticleSizesRemoved.Clone(), ConfigStdReportParticleSizeCollection)
            End With

            Return cfgOut
        End Function

#End Region

#Region " Public Properties "

        Public Property StdReportID As Integer
            Get
                Return m_iID
            End Get
            Set(value As Integer)
                ' An unchanged ID returns early, which skips both WasModified and the push to the
                ' children.
                If value = m_iID Then
                    Exit Property
                End If

                m_iID = value
                WasModified = True

                ' Keeps every location and particle size already held pointing at the new ID.
                ' Children added later get it from the AddingItem handlers instead.
                If m_colLocations IsNot Nothing Then

                    For Each cfgLocation As ConfigStdReportLocation In m_colLocations

                        If cfgLocation IsNot Nothing Then
                            cfgLocation.StdReportID = m_iID
                        End If

                    Next

                End If

                If m_colParticleSizes IsNot Nothing Then

                    For Each cfgParticleSizes As ConfigStdReportParticleSize In m_colParticleSizes

                        If cfgParticleSizes IsNot Nothing Then
                            cfgParticleSizes.StdReportID = m_iID
                        End If

                    Next

                End If

            End Set
        End Property

        Public Property OwnerID As Integer
            Get
                Return m_iOwnerID
            End Get
            Set(value As Integer)
                If Not value = m_iOwnerID Then
                    m_iOwnerID = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property IsPublic As Boolean
            Get
                Return m_bIsPublic
            End Get
            Set(value As Boolean)
                If Not value = m_bIsPublic Then
                    m_bIsPublic = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property Name As String
            Get
                Return m_sName
            End Get
            Set(value As String)
                ' Nothing is stored as an empty string. A 40-character name keeps only its first
                ' 32 characters.
                If value Is Nothing Then
                    value = String.Empty
                ElseIf value.Length > MaxNameLength Then
                    value = value.Substring(0, MaxNameLength)
                End If

                ' String.Equals is ordinal and case-sensitive, so changing only the letter case
                ' still counts as a modification.
                If Not m_sName.Equals(value) Then
                    m_sName = value
                    WasModified = True
                End If
            End Set
        End Property
        Public Overrides Function ToString() As String
            Return Name
        End Function
        Public Property StartTime As Date
            Get
                Return m_dtStaticStartTime
            End Get
            Set(value As Date)
                ' StartTime and EndTime are set on their own, and neither setter checks that the
                ' start falls before the end.
                If Not Date.Equals(m_dtStaticStartTime, value) Then
                    m_dtStaticStartTime = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property EndTime As Date
            Get
                Return m_dtStaticEndTime
            End Get
            Set(value As Date)
                If Not Date.Equals(m_dtStaticEndTime, value) Then
                    m_dtStaticEndTime = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property StandardType As String
            Get
                Return m_sStandardType
            End Get
            Set(value As String)
                ' Nothing becomes an empty string, so the Equals call below always has a non-null
                ' value.
                If value Is Nothing Then
                    value = String.Empty
                End If

                If Not m_sStandardType.Equals(value) Then
                    m_sStandardType = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property ClassLevel As ClassLevel
            Get
                Return m_clsLevel
            End Get
            Set(value As ClassLevel)
                ' Nothing is replaced by CannotClassify, so m_clsLevel is never left empty by this
                ' setter.
                If value Is Nothing Then
                    value = ParticleStandards.ClassLevel.CannotClassify
                End If

                If Not value.Equals(m_clsLevel) Then
                    m_clsLevel = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property RoomArea As Double
            Get
                Return m_dRoomArea
            End Get
            Set(value As Double)
                ' Negative areas are clamped, so setting -5 stores 0 and marks the report modified
                ' if the area was not already 0.
                If value < 0 Then
                    value = 0
                End If
                ' ~= comparison for doubles OR = comparison for 0 value
                If value < m_dRoomArea - Double.Epsilon OrElse value > m_dRoomArea + Double.Epsilon Then
                    m_dRoomArea = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property RoomAreaUnits As Units
            Get
                Return m_unitsRoomArea
            End Get
            Set(value As Units)
                If Not m_unitsRoomArea.Equals(value) Then
                    m_unitsRoomArea = value
                    WasModified = True
                End If
            End Set
        End Property

        Public Property RoomAirFlow As RoomAirFlow
            Get
                Return m_iRoomAirFlow
            End Get
            Set(value As RoomAirFlow)
                If Not m_iRoomAirFlow = value Then
                    m_iRoomAirFlow = value
                    Me.WasModified = True
                End If
            End Set
        End Property

        Public Property RoomStatus As RoomStatus
            Get
                Return m_iRoomStatus
            End Get
            Set(value As RoomStatus)
                If Not m_iRoomStatus = value Then
                    m_iRoomStatus = value
                    Me.WasModified = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The collection itself cannot be swapped out, but callers add and remove items on it
        ''' directly, and the event handlers below react to those changes.
        ''' </summary>
        Public ReadOnly Property Locations As ConfigStdReportLocationCollection
            Get
                Return m_colLocations
            End Get
        End Property

        ''' <summary>
        ''' Gathers items removed from Locations, including those removed by a clear, so a caller
        ''' can act on what was dropped.
        ''' </summary>
        Public ReadOnly Property RemovedLocations As ConfigStdReportLocationCollection
            Get
                Return m_colLocationsRemoved
            End Get
        End Property

        Public ReadOnly Property ParticleSizes As ConfigStdReportParticleSizeCollection
            Get
                Return m_colParticleSizes
            End Get
        End Property

        Public ReadOnly Property RemovedParticleSizes As ConfigStdReportParticleSizeCollection
            Get
                Return m_colParticleSizesRemoved
            End Get
        End Property

        ''' <summary>
        ''' Unlike the other setters, this one stores the value as given, Nothing included, and does
        ''' not set WasModified.
        ''' </summary>
        Public Property OperatorName() As String
            Get
                Return m_sOperatorName
            End Get
            Set(value As String)
                m_sOperatorName = value
            End Set
        End Property

        ''' <summary>
        ''' As with OperatorName, changing the test date does not set WasModified.
        ''' </summary>
        Public Property TestDate() As Date
            Get
                Return m_dtTestDate
            End Get
            Set(value As Date)
                m_dtTestDate = value
            End Set
        End Property

        ''' <summary>
        ''' Equality compares only the ID, so two reports that both still have the default ID of -1
        ''' count as equal.
        ''' </summary>
        Public Overloads Function Equals(cfg As ConfigStdReport) As Boolean

            If cfg IsNot Nothing AndAlso Me.m_iID = cfg.m_iID Then
                Return True
            End If

            Return False
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean

            ' Any object that is not a ConfigStdReport, including Nothing, compares as unequal.
            If obj IsNot Nothing AndAlso TypeOf obj Is ConfigStdReport Then
                Return Me.Equals(CType(obj, ConfigStdReport))
            End If

            Return False

        End Function

#End Region

#Region " Events "

        ''' <summary>
        ''' Stamps each incoming location with this report's current ID before the collection stores
        ''' it.
        ''' </summary>
        Private Sub m_colLocations_AddingItem(sender As Object, e As EventArgsStdReportLocation) Handles m_colLocations.AddingItem

            If (e IsNot Nothing) AndAlso (e.StdReportLocation IsNot Nothing) Then
                e.StdReportLocation.StdReportID = Me.m_iID
            End If
        End Sub

        ''' <summary>
        ''' Only non-null locations are recorded, and only while the removed collection exists.
        ''' </summary>
        Private Sub m_colLocations_RemovedItem(sender As Object, e As EventArgsStdReportLocation) Handles m_colLocations.RemovedItem

            If (e IsNot Nothing) AndAlso (m_colLocationsRemoved IsNot Nothing) AndAlso (e.StdReportLocation IsNot Nothing) Then
                m_colLocationsRemoved.Add(e.StdReportLocation)
            End If
        End Sub

        Private Sub m_colLocations_Clearing(sender As Object, e As EventArgs) Handles m_colLocations.Clearing

            ' Sends every item the sender still enumerates through the RemovedItem handler, so a
            ' clear is recorded the same way as one-by-one removals.
            If (sender IsNot Nothing) AndAlso (TypeOf sender Is ConfigStdReportLocationCollection) Then

                For Each Location As ConfigStdReportLocation In CType(sender, ConfigStdReportLocationCollection)
                    m_colLocations_RemovedItem(sender, New EventArgsStdReportLocation(Location))
                Next

            End If
        End Sub

        ''' <summary>
        ''' Stamps each incoming particle size with this report's ID, in the same way as for
        ''' locations.
        ''' </summary>
        Private Sub m_colParticleSizes_AddingItem(sender As Object, e As EventArgsStdReportParticleSize) Handles m_colParticleSizes.AddingItem

            If (e IsNot Nothing) AndAlso (e.StdReportParticleSize IsNot Nothing) Then
                e.StdReportParticleSize.StdReportID = Me.m_iID
            End If
        End Sub

        ''' <summary>
        ''' Records a removed particle size for later processing, ignoring null arguments.
        ''' </summary>
        Private Sub m_colParticleSizes_RemovedItem(sender As Object, e As EventArgsStdReportParticleSize) Handles m_colParticleSizes.RemovedItem

            If (e IsNot Nothing) AndAlso (m_colParticleSizesRemoved IsNot Nothing) AndAlso (e.StdReportParticleSize IsNot Nothing) Then
                m_colParticleSizesRemoved.Add(e.StdReportParticleSize)
            End If
        End Sub

        Private Sub m_colParticleSizes_Clearing(sender As Object, e As EventArgs) Handles m_colParticleSizes.Clearing

            If (sender IsNot Nothing) AndAlso (TypeOf sender Is ConfigStdReportParticleSizeCollection) Then

                ' Handles a clear of the particle-size collection by recording each item it still
                ' holds as removed.
                For Each ParticleSize As ConfigStdReportParticleSize In CType(sender, ConfigStdReportParticleSizeCollection)
                    m_colParticleSizes_RemovedItem(sender, New EventArgsStdReportParticleSize(ParticleSize))
                Next

            End If
        End Sub

#End Region

    End Class

End Namespace
