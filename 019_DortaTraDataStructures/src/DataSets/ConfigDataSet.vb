' Describes configured data sets and provides a lookup collection for them. A ConfigDataSet pairs
' a numeric ID, units and a virtual flag with a DataSetKey built from instrument, location,
' channel, data type and aggregate function. Equality, hashing and sort order go by that key, not
' by the ID. BaseConfigDataSetCollection keeps the same items in a list, which gives the count and
' enumeration order, and in two dictionaries, by ID and by key, which serve lookups. The three
' must therefore be kept in step by whatever fills them. Lookups return Nothing instead of
' throwing when nothing matches.
Imports System
Imports System.Collections.Generic
Imports DortaTra.Core


Namespace DataSets


    ''' <summary>
    ''' Holds the storage only as protected fields and exposes read access; this class itself never
    ''' adds or removes items.
    ''' </summary>
    Public MustInherit Class BaseConfigDataSetCollection
        Implements IEnumerable(Of ConfigDataSet)


        ' member variables

        Protected m_listItems As List(Of ConfigDataSet)
        Protected m_dictionaryItemsByID As Dictionary(Of Integer, ConfigDataSet)
        Protected m_dictionaryItemsByKey As Dictionary(Of DataSetKey, ConfigDataSet)


        ' constructor

        Public Sub New()
            ' create the list and hash lookups
            m_listItems = New List(Of ConfigDataSet)(256)
            ' The 256 capacities only pre-size storage and put no limit on the count.
            m_dictionaryItemsByID = New Dictionary(Of Integer, ConfigDataSet)(256)
            m_dictionaryItemsByKey = New Dictionary(Of DataSetKey, ConfigDataSet)(256)
        End Sub

        ''' <summary>
        ''' Shares, rather than copies, the other collection's list and dictionaries, so items added
        ''' through either object appear in both.
        ''' </summary>
        Public Sub New(ByVal collection As BaseConfigDataSetCollection)
            ' save off the list and hash lookups
            m_listItems = collection.m_listItems
            m_dictionaryItemsByID = collection.m_dictionaryItemsByID
            m_dictionaryItemsByKey = collection.m_dictionaryItemsByKey
        End Sub

        ' methods

        Default Public ReadOnly Property Item(ByVal iDataSetID As Integer) As ConfigDataSet
            Get
                ' TryGetValue leaves cfg as Nothing when the ID is absent, so unknown IDs return
                ' Nothing.
                Dim cfg As ConfigDataSet = Nothing
                m_dictionaryItemsByID.TryGetValue(iDataSetID, cfg)
                Return cfg
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal key As DataSetKey) As ConfigDataSet
            Get
                Dim cfg As ConfigDataSet = Nothing
                ' A Nothing key returns Nothing without reaching the dictionary, which would throw
                ' on a null key.
                If Not key Is Nothing Then
                    m_dictionaryItemsByKey.TryGetValue(key, cfg)
                End If
                Return cfg
            End Get
        End Property

        ''' <summary>
        ''' Builds a key with AggregateFunctionTypes.None, the empty code used for non-aggregated
        ''' data.
        ''' </summary>
        Public Overloads Function GetByParameters(ByVal iInstrumentID As Integer, ByVal iLocationID As Integer, ByVal siChannel As Short, ByVal typeData As DataType) As ConfigDataSet
            Dim key As New DataSetKey(iInstrumentID, iLocationID, siChannel, typeData, AggregateFunctionTypes.None)
            Return Me(key)
        End Function

        Public Overloads Function GetByParameters(ByVal iInstrumentID As Integer, ByVal iLocationID As Integer, ByVal siChannel As Short, ByVal typeData As DataType, ByVal typeAggregate As AggregateFunctionType) As ConfigDataSet
            Dim key As New DataSetKey(iInstrumentID, iLocationID, siChannel, typeData, typeAggregate)
            Return Me(key)
        End Function


        ''' <summary>
        ''' Counts the list, not the dictionaries.
        ''' </summary>
        Public ReadOnly Property Count() As Integer
            Get
                Return m_listItems.Count
            End Get
        End Property

        ''' <summary>
        ''' A config whose ID is still InvalidDataSetID (-1, as the parameterless constructor sets)
        ''' is matched by key instead of by ID.
        ''' </summary>
        Public Function Contains(ByVal config As ConfigDataSet) As Boolean
            If config Is Nothing Then
                Return False
            ElseIf config.DataSetID = ConfigDataSet.InvalidDataSetID Then
                Return Me.ContainsDataSetKey(config.DataSetKey)
            Else
                Return m_dictionaryItemsByID.ContainsKey(config.DataSetID)
            End If
        End Function

        Public Function ContainsDataSetID(ByVal iDataSetID As Integer) As Boolean
            Return m_dictionaryItemsByID.ContainsKey(iDataSetID)
        End Function

        Public Function ContainsDataSetKey(ByVal key As DataSetKey) As Boolean
            If key Is Nothing Then
                Return False
            Else
                Return m_dictionaryItemsByKey.ContainsKey(key)
            End If
        End Function

        ''' <summary>
        ''' Enumeration follows the list's order, not ID or key order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator(Of ConfigDataSet) Implements IEnumerable(Of ConfigDataSet).GetEnumerator
            Return m_listItems.GetEnumerator()
        End Function

        Public Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

    End Class


    Public Class ConfigDataSet
        Implements ICloneable, IComparable, IComparable(Of ConfigDataSet)


        ' member variables

        Private m_iDataSetID As Integer
        ''' <summary>
        ''' Identity of the data set: Equals, GetHashCode and CompareTo all go through this key.
        ''' </summary>
        Private m_dataSetKey As DataSetKey
        Private m_unitsData As Units
        Private m_bIsVirtual As Boolean

        ''' <summary>
        ''' Marks a data set not yet assigned an ID; Contains falls back to key lookup for it.
        ''' </summary>
        Public Const InvalidDataSetID As Integer = -1
        Public Const MaxDataTypeLength As Integer = 8
        Public Const MaxAggregateFunctionTypeLength As Integer = 16
        Public Const MaxUnitTypeLength As Integer = 8


        ' constructors / destructors

        Public Sub New()
            ' Creates a placeholder with -1 for the IDs and channel, Temperature data, no units,
            ' no aggregate and not virtual.
            Me.New(-1, -1, -1, -1, DataTypes.Temperature, UnitTypes.None, False)
        End Sub

        Public Sub New(ByVal iDataSetID As Integer, ByVal key As DataSetKey, ByVal unitsData As Units, ByVal bIsVirtual As Boolean)
            ' The key must not be Nothing. Its parts are read out and a new DataSetKey is built
            ' from them, so the object does not hold the caller's key instance.
            Me.New(iDataSetID, key.InstrumentID, key.LocationID, key.InstrumentChannel, key.DataType, key.AggregateType, unitsData, bIsVirtual)
        End Sub

        Public Sub New(ByVal iDataSetID As Integer, ByVal iInstrumentID As Integer, ByVal iLocationID As Integer, ByVal siChannel As Short, ByVal typeData As DataType, ByVal unitsData As Units, ByVal bIsVirtual As Boolean)
            Me.New(iDataSetID, iInstrumentID, iLocationID, siChannel, typeData, AggregateFunctionTypes.None, unitsData, bIsVirtual)
        End Sub

        Public Sub New(ByVal iDataSetID As Integer, ByVal iInstrumentID As Integer, ByVal iLocationID As Integer, ByVal siChannel As Short, ByVal typeData As DataType, ByVal typeAggregate As AggregateFunctionType, ByVal unitsData As Units, ByVal bIsVirtual As Boolean)
            ' save input variables
            m_iDataSetID = iDataSetID
            m_unitsData = unitsData
            m_bIsVirtual = bIsVirtual

            ' generate a string to uniquely identify this data set
            m_dataSetKey = New DataSetKey(iInstrumentID, iLocationID, siChannel, typeData, typeAggregate)
        End Sub


        ' properties

        Public Function Clone() As Object Implements ICloneable.Clone
            ' Shallow copy: the clone shares this object's DataSetKey instance, while changing
            ' DataSetID on the clone leaves the original untouched.
            Return Me.MemberwiseClone()
        End Function


        ''' <summary>
        ''' Changing the ID does not change equality or the hash code, which depend only on the key,
        ''' but it does change which dictionary entry Contains checks.
        ''' </summary>
        Public Property DataSetID() As Integer
            Get
                Return m_iDataSetID
            End Get
            Set(ByVal value As Integer)
                m_iDataSetID = value
            End Set
        End Property

        Public ReadOnly Property DataSetKey() As DataSetKey
            Get
                Return m_dataSetKey
            End Get
        End Property

        Public ReadOnly Property InstrumentID() As Integer
            Get
                Return m_dataSetKey.InstrumentID
            End Get
        End Property

        Public ReadOnly Property LocationID() As Integer
            Get
                Return m_dataSetKey.LocationID
            End Get
        End Property

        Public ReadOnly Property Channel() As Short
            Get
                Return m_dataSetKey.InstrumentChannel
            End Get
        End Property

        Public ReadOnly Property ChannelName() As String
            Get
                ' Channel 0 or below means no channel and gives an empty name. Particle-count and
                ' mass-concentration types use the channel wording and all others use the analog
                ' wording, with the channel number as the format argument.
                If m_dataSetKey.InstrumentChannel <= 0 Then
                    Return String.Empty
                ElseIf m_dataSetKey.DataType.IsParticleCount OrElse _
                m_dataSetKey.DataType.IsNormalizedParticleCount OrElse _
                m_dataSetKey.DataType.IsDifferentialParticleCount OrElse _
                m_dataSetKey.DataType.IsIAQMassConcentration OrElse _
                m_dataSetKey.DataType.IsSummationParticleCount Then
                    Return String.Format(Strings.DataSetChannelNameChannel, m_dataSetKey.InstrumentChannel.ToString)
                Else
                    Return String.Format(Strings.DataSetChannelNameAnalog, m_dataSetKey.InstrumentChannel.ToString)
                End If
            End Get
        End Property

        Public ReadOnly Property DataType() As DataType
            Get
                Return m_dataSetKey.DataType
            End Get
        End Property

        ''' <summary>
        ''' True when the aggregate code is non-empty; None, whose code is empty, marks plain data.
        ''' </summary>
        Public Function IsAggregateData() As Boolean
            Return (m_dataSetKey.AggregateType.TypeString.Length > 0)
        End Function

        Public ReadOnly Property AggregateType() As AggregateFunctionType
            Get
                Return m_dataSetKey.AggregateType
            End Get
        End Property

        Public Property Units() As Units
            Get
                Return m_unitsData
            End Get
            Set(ByVal value As Units)
                m_unitsData = value
            End Set
        End Property

        Public Function IsVirtual() As Boolean
            Return m_bIsVirtual
        End Function


        ' overridden methods

        Public Overrides Function GetHashCode() As Integer
            ' Hashes the key, so data sets that are equal under Equals fall in the same hash
            ' bucket.
            Return m_dataSetKey.GetHashCode
        End Function

        ''' <summary>
        ''' Nothing is never equal; otherwise two data sets are equal when their keys are equal,
        ''' whatever their IDs, units or virtual flags.
        ''' </summary>
        Public Overloads Function Equals(ByVal cfgDataSet As ConfigDataSet) As Boolean
            If cfgDataSet Is Nothing Then
                Return False
            Else
                Return m_dataSetKey.Equals(cfgDataSet.m_dataSetKey)
            End If
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If (Not obj Is Nothing) AndAlso (TypeOf obj Is ConfigDataSet) Then
                Return Me.Equals(DirectCast(obj, ConfigDataSet))
            Else
                Return False
            End If
        End Function

        Public Overloads Function CompareTo(ByVal cfg As ConfigDataSet) As Integer Implements IComparable(Of ConfigDataSet).CompareTo
            Dim iCompare As Integer

            ' Equal keys return 0 at once, without comparing the individual fields.
            If Me.Equals(cfg) Then
                Return 0
            End If

            iCompare = Me.InstrumentID.CompareTo(cfg.InstrumentID)
            ' An Integer in an If is converted to Boolean, so any nonzero comparison result
            ' returns at once and zero falls through to the next field.
            If iCompare Then
                Return iCompare
            End If

            iCompare = Me.LocationID.CompareTo(cfg.LocationID)
            If iCompare Then
                Return iCompare
            End If

            iCompare = Me.Channel.CompareTo(cfg.Channel)
            If iCompare Then
                Return iCompare
            End If

            iCompare = Me.DataType.CompareTo(cfg.DataType)
            If iCompare Then
                Return iCompare
            End If

            ' Plain data sets sort before aggregated ones whose other fields match. Two aggregates
            ' compare by localized display name, so their relative order follows the current
            ' culture's names and collation.
            If AggregateType.Equals(AggregateFunctionTypes.None) AndAlso cfg.AggregateType.Equals(AggregateFunctionTypes.None) Then
                Return 0
            ElseIf AggregateType.Equals(AggregateFunctionTypes.None) Then
                Return -1
            ElseIf cfg.AggregateType.Equals(AggregateFunctionTypes.None) Then
                Return 1
            Else
                Return AggregateType.Name.CompareTo(cfg.AggregateType.Name)
            End If
        End Function

        Public Overloads Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            ' Nothing and objects of other types make this instance compare as greater.
            If obj Is Nothing Then
                Return 1
            ElseIf Not TypeOf obj Is ConfigDataSet Then
                Return 1
            Else
                Return Me.CompareTo(DirectCast(obj, ConfigDataSet))
            End If
        End Function

    End Class


End Namespace
