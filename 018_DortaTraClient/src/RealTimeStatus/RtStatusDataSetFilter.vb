Imports DortaTra.Database.DataSets
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.DataStructures.Instrumentation.Devices
Imports DortaTra.DataStructures.Locations

Namespace RealTimeStatus
''' <summary>
''' Holds the criteria for choosing which current data sets appear in the live status view. A
''' Nothing location or instrument, or DataTypes.None, means that criterion is not applied.
''' </summary>
Public Class RtStatusDataSetFilter

    ''' <summary>
    ''' Creates a new data set filter.
    ''' </summary>
    Public Sub New()
        ' With these defaults the filter passes every continuous data set whose data type is
        ' selectable, subject only to a default alarm group filter.
        Me.New(Nothing, Nothing, DataTypes.None, Nothing)
    End Sub

    ''' <summary>
    ''' Creates a new data set filter.
    ''' </summary>
    Public Sub New(cfgLocation As ConfigLocation,
                cfgInstrument As ConfigInstrument,
                typeData As DataType,
                filterAlarmGroup As RtStatusAlarmGroupFilter)
        MyBase.New()

        ' Initialize this object.
        m_cfgLocation = cfgLocation
        m_cfgInstrument = cfgInstrument
        m_typeData = typeData

        ' Verify the alarm filter.
        If (filterAlarmGroup Is Nothing) Then filterAlarmGroup = New RtStatusAlarmGroupFilter

        ' Initialize this object.
        m_filterAlarmGroup = filterAlarmGroup
    End Sub

    Private m_cfgLocation As ConfigLocation

    Private m_cfgInstrument As ConfigInstrument

    Private m_typeData As DataType

    ''' <summary>
    ''' Never Nothing: the constructor replaces Nothing with a new filter and the property is
    ''' read-only, so IsFilteredIn calls it without a check.
    ''' </summary>
    Private m_filterAlarmGroup As RtStatusAlarmGroupFilter

    ''' <summary>
    ''' Gets or sets the location filter.
    ''' </summary>
    Public Property Location As ConfigLocation
        Get
            Return m_cfgLocation
        End Get
        Set(value As ConfigLocation)
            m_cfgLocation = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the instrument filter.
    ''' </summary>
    Public Property Instrument As ConfigInstrument
        Get
            Return m_cfgInstrument
        End Get
        Set(value As ConfigInstrument)
            m_cfgInstrument = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the data type filter.
    ''' </summary>
    Public Property DataType As DataType
        Get
            Return m_typeData
        End Get
        Set(value As DataType)
            m_typeData = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the alarming filter.
    ''' </summary>
    Public ReadOnly Property AlarmGroup As RtStatusAlarmGroupFilter
        Get
            Return m_filterAlarmGroup
        End Get
    End Property

    ''' <summary>
    ''' Tests whether data set is filtered in.
    ''' </summary>
    Public Function IsFilteredIn(data As CurrentData) As Boolean

        ' Verify whether data set is filtered in.
        If (data Is Nothing) Then Return False

        ' Verify whether data set is filtered in.
        If (data.Config Is Nothing) Then Return False

        ' Verify the data collection type.
        If Not data.DataCollectionType.Equals(DataCollectionTypes.Continuous) Then Return False

        ' Verify the data type.
        If Not data.Config.DataType.IsSelectable Then Return False

        ' Verify the location.
        If (m_cfgLocation IsNot Nothing) Then
            ' Locations are matched by ID, not by object identity.
            If (data.Config.LocationID <> m_cfgLocation.ID) Then Return False
        End If

        ' Verify the instrument.
        If (m_cfgInstrument IsNot Nothing) Then
            ' Instruments are matched on InstrumentID.
            If (data.Config.InstrumentID <> m_cfgInstrument.InstrumentID) Then Return False
        End If

        ' Verify the data type.
        If Not m_typeData.Equals(DataTypes.None) Then
            ' Family types match any member of the family. A particle count filter accepts every
            ' data type whose IsParticleCount is true. The first family flag set on the filter
            ' decides, so the order of these branches matters.
            If (m_typeData.IsParticleCount) Then
                If Not (data.Config.DataType.IsParticleCount) Then Return False
            ElseIf (m_typeData.IsNormalizedParticleCount) Then
                If Not (data.Config.DataType.IsNormalizedParticleCount) Then Return False
            ElseIf (m_typeData.IsDifferentialParticleCount) Then
                If Not (data.Config.DataType.IsDifferentialParticleCount) Then Return False
            ElseIf (m_typeData.IsIAQMassConcentration) Then
                If Not (data.Config.DataType.IsIAQMassConcentration) Then Return False
            ElseIf (m_typeData.IsSummationParticleCount) Then
                If Not (data.Config.DataType.IsSummationParticleCount) Then Return False
            Else
                ' Data types outside the listed families must be equal to the filter's type.
                If Not (data.Config.DataType.Equals(m_typeData)) Then Return False
            End If
        End If

        ' Verify the alarm group.
        If (m_filterAlarmGroup.IsFilteredOut(data)) Then Return False

        ' Return success.
        Return True
    End Function

    ''' <summary>
    ''' Tests whether data set is filtered out.
    ''' </summary>
    Public Function IsFilteredOut(data As CurrentData) As Boolean
        ' This is the exact negation of IsFilteredIn, so Nothing data or data without a Config
        ' counts as filtered out.
        Return Not IsFilteredIn(data)
    End Function
End Class
End Namespace
