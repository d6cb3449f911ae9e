' Collects the stored data sets for one location, particle size and time range: normalized
' particle counts, plus the cumulative count, sample time and sample volume data sets from the
' same instrument and channel. Callers set LocationID, ParticleSize and the range through
' SetTimeRange, then call Load and read the four collection properties. Changing any of these
' filters to a new value clears what was loaded, so the collections always match the current
' filters. Load builds fresh collections and assigns them to the fields only when it succeeds.
Option Explicit On
Option Strict On
Option Infer Off

Imports DortaTra.DataStructures
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database.DataSets

Namespace ParticleStandards

Public Class StdReportDataReader

    Private m_dtStart As Date = Date.MinValue
    Private m_dtEnd As Date = Date.MinValue
    ''' <summary>
    ''' -1 until set; Load compares it directly against each configured data set's LocationID.
    ''' </summary>
    Private m_iLocationID As Integer = -1
    ''' <summary>
    ''' Load returns False unless this type is a particle count type.
    ''' </summary>
    Private m_typeParticleSize As DataType = DataTypes.None

    ''' <summary>
    ''' Unlike the other three, this collection is not created up front, so ParticleCountDataSets
    ''' returns Nothing until the first successful Load.
    ''' </summary>
    Private m_colCountDataSets As DataSetCollection
    Private m_colNormalizedDataSets As New DataSetCollection
    Private m_colSampleVolumeDataSets As New DataSetCollection
    Private m_colSampleTimeDataSets As New DataSetCollection

    Public Property LocationID() As Integer
        Get
            Return m_iLocationID
        End Get
        Set(ByVal value As Integer)
            If value <> m_iLocationID Then
                m_iLocationID = value
                Clear()
            End If
        End Set
    End Property

    Public Property ParticleSize As DataType
        Get
            Return m_typeParticleSize
        End Get
        Set(value As DataType)
            ' Equals is used so that assigning an equal value keeps the loaded data.
            If Not m_typeParticleSize.Equals(value) Then
                m_typeParticleSize = value
                Clear()
            End If
        End Set
    End Property

    Public ReadOnly Property StartTime() As Date
        Get
            Return m_dtStart
        End Get
    End Property

    Public ReadOnly Property EndTime() As Date
        Get
            Return m_dtEnd
        End Get
    End Property

    ''' <summary>
    ''' A reversed range returns False and leaves the stored range unchanged. Equal start and end
    ''' are accepted. Resending the current range returns True without clearing, and any other valid
    ''' range clears loaded data.
    ''' </summary>
    Public Function SetTimeRange(ByVal dtStart As Date, ByVal dtEnd As Date) As Boolean
        If dtStart > dtEnd Then
            Return False
        ElseIf dtStart = m_dtStart AndAlso dtEnd = m_dtEnd Then
            Return True
        Else
            Clear()
            m_dtStart = dtStart
            m_dtEnd = dtEnd
            Return True
        End If
    End Function

    Public ReadOnly Property ParticleCountDataSets As DataSetCollection
        Get
            Return m_colCountDataSets
        End Get
    End Property

    Public ReadOnly Property NormalizedParticleDataSets As DataSetCollection
        Get
            Return m_colNormalizedDataSets
        End Get
    End Property

    Public ReadOnly Property SampleVolumeDataSets As DataSetCollection
        Get
            Return m_colSampleVolumeDataSets
        End Get
    End Property

    Public ReadOnly Property SampleTimeDataSets As DataSetCollection
        Get
            Return m_colSampleTimeDataSets
        End Get
    End Property

    Public Sub Clear()
        If m_colCountDataSets IsNot Nothing Then m_colCountDataSets.Clear()
        If m_colNormalizedDataSets IsNot Nothing Then m_colNormalizedDataSets.Clear()
        If m_colSampleTimeDataSets IsNot Nothing Then m_colSampleTimeDataSets.Clear()
        If m_colSampleVolumeDataSets IsNot Nothing Then m_colSampleVolumeDataSets.Clear()
    End Sub

    ''' <summary>
    ''' Looks only at the normalized collection, because Load never keeps companion data without a
    ''' normalized data set. Returns True if any entry holds at least one value.
    ''' </summary>
    Public Function HasData() As Boolean
        If m_colNormalizedDataSets IsNot Nothing Then
            For Each ds As DataSet In m_colNormalizedDataSets
                If ds IsNot Nothing AndAlso ds.Count > 0 Then Return True
            Next
        End If
        Return False
    End Function

    Public Function Load() As Boolean
        ' Clearing first means that a failed Load leaves the collections empty rather than holding
        ' older results.
        Clear()
        ' Date.MinValue marks a range that has never been set, so Load fails until SetTimeRange
        ' has been called.
        If m_dtStart = Date.MinValue OrElse m_dtEnd = Date.MinValue OrElse m_dtStart > m_dtEnd OrElse Not m_typeParticleSize.IsParticleCount Then Return False

        Dim dParticleSize As Double = m_typeParticleSize.ToParticleSize()

        Dim dtType_Count As DataType = DataType.CreateAirborneParticleCountType(dParticleSize)
        Dim dtType_Norm As DataType = DataType.CreateAirborneNormalizedParticleCountType(dParticleSize)
        Dim colCountDataSets As New DataSetCollection
        Dim colNormDataSets As New DataSetCollection
        Dim colSampleTimeDataSets As New DataSetCollection
        Dim colSampleVolumeDataSets As New DataSetCollection
        If colNormDataSets Is Nothing OrElse colSampleTimeDataSets Is Nothing OrElse colSampleVolumeDataSets Is Nothing Then Return False

        Dim rdr As New DataSetReader()
        If rdr Is Nothing Then Return False
        If Not rdr.SetTimeRange(m_dtStart, m_dtEnd) Then Return False

        ' Companion lookups can find nothing. For example, three normalized data sets with only
        ' two count matches give collections of three and two. The collections can therefore
        ' differ in length, and their indexes need not line up.
        For Each ci As ConfigDataSet In DataSetServices.Items
            If ci IsNot Nothing AndAlso ci.DataType.Equals(dtType_Norm) AndAlso m_iLocationID = ci.LocationID Then
                ' If any normalized data set fails to read, the whole load stops and returns
                ' False.
                If Not rdr.Load(ci.DataSetID) Then Return False

                'The normalized particle count gets precedence over the cumulative particle count
                Dim ds As DataSet = rdr.get_DataSet(ci.DataSetID)
                ' Empty normalized data sets are skipped, and their companion data sets are not
                ' loaded.
                If ds IsNot Nothing AndAlso ds.Count > 0 Then
                    colNormDataSets.Add(rdr.get_DataSet(ci.DataSetID))

                    ' Companions are matched on the same instrument, location and channel as the
                    ' normalized data set.
                    Dim ciCount As ConfigDataSet = DataSetServices.Items.GetByParameters(ci.InstrumentID, ci.LocationID, ci.Channel, dtType_Count)
                    If ciCount IsNot Nothing Then
                        rdr.Load(ciCount.DataSetID)
                        colCountDataSets.Add(rdr.get_DataSet(ciCount.DataSetID))
                    End If
                    Dim ciST As ConfigDataSet = DataSetServices.Items.GetByParameters(ci.InstrumentID, ci.LocationID, ci.Channel, DataTypes.SampleTime)
                    If ciST IsNot Nothing Then
                        rdr.Load(ciST.DataSetID)
                        colSampleTimeDataSets.Add(rdr.get_DataSet(ciST.DataSetID))
                    End If
                    Dim ciSV As ConfigDataSet = DataSetServices.Items.GetByParameters(ci.InstrumentID, ci.LocationID, ci.Channel, DataTypes.SampleVolume)
                    If ciSV IsNot Nothing Then
                        rdr.Load(ciSV.DataSetID)
                        colSampleVolumeDataSets.Add(rdr.get_DataSet(ciSV.DataSetID))
                    End If
                End If
            End If
        Next
        ' With no normalized data found, Load fails and the fields keep their cleared collections.
        If colNormDataSets.Count <= 0 Then Return False

        ' The fields are replaced only after the loop completes, so partial results from an
        ' aborted loop are never exposed.
        m_colCountDataSets = colCountDataSets
        m_colNormalizedDataSets = colNormDataSets
        m_colSampleTimeDataSets = colSampleTimeDataSets
        m_colSampleVolumeDataSets = colSampleVolumeDataSets

        Return True
    End Function

End Class

End Namespace
