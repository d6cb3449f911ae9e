' Defines the shared contract for particle standards: display names, the class limit table and
' per-class limits, sampling minimums, units, and classification of a measured concentration.
' Subclasses must supply the type string, the name, the table and ConcentrationLimit; every other
' member has a metric default they may override. Several defaults call other overridable members,
' so one override can change several results. MinRoomSamples calls MinLocations and
' MinLocationSamples, MinSampleVolume and Classify call ConcentrationLimit, and Classify reads the
' table through the room-status overload. Identity rests on StandardTypeString, while ToString
' shows the display name.
Imports System.Globalization
Imports DortaTra
Imports DortaTra.Core

Namespace ParticleStandards
    Public MustInherit Class StdRules
        Public MustOverride ReadOnly Property StandardTypeString As String
        Public MustOverride ReadOnly Property StandardName As String

        Public Overrides Function ToString() As String
            Return Me.StandardName
        End Function

        ''' <summary>
        ''' Combines the current culture's short date pattern with a 24-hour time, and reads the
        ''' culture again on each call.
        ''' </summary>
        Public Overridable ReadOnly Property DateTimeFormat As String
            Get
                Return CultureInfo.CurrentCulture().DateTimeFormat().ShortDatePattern _
                        & " HH:mm:ss"
            End Get
        End Property

        ''' <summary>
        ''' This is the default property, which is why StdServices can write rules(iAirFlow); values
        ''' outside the enum give an empty string.
        ''' </summary>
        Default Public Overridable ReadOnly Property RoomAirFlowName(
                ByVal iRoomAirFlow As RoomAirFlow) As String
            Get
                Select Case iRoomAirFlow
                    Case RoomAirFlow.Unidirectional
                        Return Strings.ParticleStandardRoomAirFlowUnidirectional
                    Case RoomAirFlow.Nonunidirectional
                        Return Strings.ParticleStandardRoomAirFlowNonunidirectional
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        Public Overridable ReadOnly Property RoomStatusHeaderName() As String
            Get
                Return Strings.ParticleStandardRoomState
            End Get
        End Property

        Public Overridable ReadOnly Property RoomStatusName(
                ByVal iRoomStatus As RoomStatus) As String
            Get
                Select Case iRoomStatus
                    Case RoomStatus.AsBuilt
                        Return Strings.ParticleStandardRoomStatusAsBuilt
                    Case RoomStatus.AtRest
                        Return Strings.ParticleStandardRoomStatusAtRest
                    Case RoomStatus.Operational
                        Return Strings.ParticleStandardRoomStatusOperational
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        ''' <summary>
        ''' The Static array is created once per instance, and each call hands out that same array,
        ''' so a caller that changes an element changes what later calls see.
        ''' </summary>
        Public Overridable ReadOnly Property RoomStatuses() As RoomStatus()
            Get
                Static vRoomStatuses() As RoomStatus = {
                    RoomStatus.AsBuilt,
                    RoomStatus.AtRest,
                    RoomStatus.Operational
                }

                Return vRoomStatuses
            End Get
        End Property

        Public Overridable ReadOnly Property ClassLevelHeaderName() As String
            Get
                Return Strings.ParticleStandardClassLevel
            End Get
        End Property

        Public Overridable ReadOnly Property ClassLevelLimitName() As String
            Get
                Return Strings.StandardReportStatisticClassLimit
            End Get
        End Property

        Public MustOverride ReadOnly Property ConcentrationLimitTable() As ConcentrationLimitTable

        ''' <summary>
        ''' Ignores the room status and returns the single table. A standard with different limits
        ''' per status overrides this, and Classify reads the table only through this overload.
        ''' </summary>
        Public Overridable ReadOnly Property ConcentrationLimitTable(
                ByVal iRoomStatus As RoomStatus) _
                As ConcentrationLimitTable
            Get
                Return Me.ConcentrationLimitTable
            End Get
        End Property

        ''' <summary>
        ''' Base standards are metric, and ConcentrationUnits and SampleVolumeUnits default to per
        ''' cubic metre and liters to match.
        ''' </summary>
        Public Overridable Function IsMetric() As Boolean
            Return True
        End Function

        Public MustOverride ReadOnly Property ConcentrationLimit(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomStatus As RoomStatus,
                ByVal typeParticleSize As DataStructures.DataSets.DataType) _
                As Double

        ''' <summary>
        ''' Returns 0 for every location count unless a subclass overrides it.
        ''' </summary>
        Public Overridable ReadOnly Property UclFactor(
                ByVal iLocationCount As Integer) _
                As Double
            Get
                Return 0
            End Get
        End Property

        ''' <summary>
        ''' Defaults to one location whatever the class or area; MinRoomSamples multiplies this
        ''' value.
        ''' </summary>
        Public Overridable ReadOnly Property MinLocations(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomAirFlow As RoomAirFlow,
                ByVal dRoomArea As Double) _
                As Integer
            Get
                Return 1
            End Get
        End Property

        Public Overridable ReadOnly Property MinLocationSampleVolumeTotal(
                ByVal clsLevel As ClassLevel) _
                As Double
            Get
                Return 0
            End Get
        End Property

        Public Overridable ReadOnly Property MinLocationSamples(
                ByVal clsLevel As ClassLevel) _
                As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>
        ''' With the defaults the result is 1 × 1 = 1; a standard with 12 locations and 3 samples
        ''' per location gives 36. iSampledLocations is not used here.
        ''' </summary>
        Public Overridable ReadOnly Property MinRoomSamples(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomAirFlow As RoomAirFlow,
                ByVal dRoomArea As Double,
                ByVal iSampledLocations As Integer) _
                As Integer
            Get
                Dim iLocationsCalculated As Integer
                Dim iSamplesPerLocation As Integer

                iLocationsCalculated = Me.MinLocations(
                        clsLevel,
                        iRoomAirFlow,
                        dRoomArea)
                iSamplesPerLocation = Me.MinLocationSamples(
                        clsLevel)

                Return iLocationsCalculated * iSamplesPerLocation
            End Get
        End Property

        Public Overridable ReadOnly Property MinSampleVolume(
                ByVal clsLevel As ClassLevel,
                ByVal iRoomStatus As RoomStatus,
                ByVal typeParticleSize As DataStructures.DataSets.DataType) _
                As Double
            Get
                ' The volume is the one that would collect 20 particles at the limit, in cubic feet
                ' as the reports compare it. The limit is per m³, × 1000 turns m³ into liters and
                ' × 0.03531466672 liters into ft³: a limit of 3520 gives 20 / 3520 × 1000 = 5.68 L
                ' = 0.2007 ft³. A limit of 0 gives infinity, because this is Double division and
                ' does not throw.
                Return 20 / Me.ConcentrationLimit(clsLevel, iRoomStatus, typeParticleSize) * 1000 * DataStructures.DataSets.UnitsScale.L_To_Ft3
            End Get
        End Property

        Public Overridable ReadOnly Property MinFlowRate() As Double
            Get
                Return 0.1
            End Get
        End Property

        Public Overridable ReadOnly Property MinSampleTime() As Integer
            Get
                Return 1
            End Get
        End Property

        Public Overridable ReadOnly Property ConcentrationUnits() As DataStructures.DataSets.Units
            Get
                Return DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter
            End Get
        End Property

        Public Overridable ReadOnly Property SampleVolumeUnits() As DataStructures.DataSets.Units
            Get
                Return DataStructures.DataSets.UnitTypes.Liters
            End Get
        End Property

        ''' <summary>
        ''' Walks the table's ClassLevels in their stored order and returns the first class whose
        ''' limit is at least the concentration, so that order decides the answer. With limits 10,
        ''' 100 and 1000, a concentration of 50 gives the second class and 2000 gives OutOfRange. A
        ''' data type that is not a particle count, or a missing table, gives CannotClassify.
        ''' </summary>
        Public Overridable Function Classify(
                ByVal iRoomStatus As RoomStatus,
                ByVal typeParticleSize As DataStructures.DataSets.DataType,
                ByVal dConcentration As Double) _
                As ClassLevel
            If typeParticleSize.IsParticleCount = False Then Return ClassLevel.CannotClassify
            If Me.ConcentrationLimitTable(iRoomStatus) Is Nothing = True Then _
                    Return ClassLevel.CannotClassify

            For Each clsLevel As ClassLevel In Me.ConcentrationLimitTable(iRoomStatus).ClassLevels
                Dim dLimit As Double

                dLimit = Me.ConcentrationLimit(
                        clsLevel,
                        iRoomStatus,
                        typeParticleSize)

                If dConcentration <= dLimit Then
                    Return clsLevel
                End If
            Next

            Return ClassLevel.OutOfRange
        End Function

        ''' <summary>
        ''' Two rules are equal when their StandardTypeString values match exactly, case included,
        ''' whatever their runtime types.
        ''' </summary>
        Public Overloads Function Equals(ByVal std As StdRules) As Boolean
            If std Is Nothing Then
                Return False
            ElseIf std.StandardTypeString.Equals(Me.StandardTypeString) Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Anything that is not a StdRules, Nothing included, is unequal; otherwise the typed
        ''' overload decides.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing = False AndAlso TypeOf obj Is StdRules Then
                Return Me.Equals(CType(obj, StdRules))
            Else
                Return False
            End If
        End Function
    End Class
End Namespace
