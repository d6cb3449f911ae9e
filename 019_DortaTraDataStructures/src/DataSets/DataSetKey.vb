Imports System.Runtime.CompilerServices

Namespace DataSets
''' <summary>A data set key, which uniquely identifies a data buffer</summary>
Public Class DataSetKey

#Region "Traditional Fields Public Properties"
    Private m_iInstrumentID As Integer
    Private m_iLocationID As Integer
    Private m_siChannel As Short
    Private m_typeData As DataType
    Private m_typeAggregate As AggregateFunctionType

    ''' <summary>
    ''' Cached once in the constructor; no field changes after construction, so it stays valid.
    ''' </summary>
    Private m_iHashCode As Integer
#End Region

#Region "Constructor Destruction"
    ''' <summary>Class constructor that takes all parameters</summary>
    ''' <param name="iInstrumentID">The instrument id used to collect data</param>
    ''' <param name="iLocationID">The instrument location where the data was collected</param>
    ''' <param name="siChannel">The instrument channel used to collect the data</param>
    ''' <param name="typeData">The type of data the instrument is collection</param>
    ''' <param name="typeAggregate">The aggregate function applied to the data points</param>
    Public Sub New(ByVal iInstrumentID As Integer, ByVal iLocationID As Integer, ByVal siChannel As Short, _
                            ByVal typeData As DataType, ByVal typeAggregate As AggregateFunctionType)
        m_iInstrumentID = iInstrumentID
        m_iLocationID = iLocationID
        m_siChannel = siChannel
        m_typeData = typeData
        m_typeAggregate = typeAggregate

        ' Plain XOR of the five parts: swapped instrument and location IDs, such as 3 and 7 versus
        ' 7 and 3, give the same hash, and equal IDs such as 5 and 5 cancel to 0.
        m_iHashCode = Me.m_iInstrumentID Xor Me.m_iLocationID Xor Me.m_siChannel.GetHashCode _
            Xor Me.m_typeData.GetHashCode Xor Me.m_typeAggregate.GetHashCode

    End Sub


#End Region

#Region "Read Only Properties"
    ''' <summary>Get the instrument id</summary>
    Public ReadOnly Property InstrumentID() As Integer
        Get
            Return Me.m_iInstrumentID
        End Get
    End Property

    ''' <summary>Get the location</summary>
    Public ReadOnly Property LocationID() As Integer
        Get
            Return Me.m_iLocationID
        End Get
    End Property

    ''' <summary>Get the channel</summary>
    Public ReadOnly Property InstrumentChannel() As Short
        Get
            Return Me.m_siChannel
        End Get
    End Property

    ''' <summary>Get the data type being fetched</summary>
    Public ReadOnly Property DataType() As DortaTra.DataStructures.DataSets.DataType
        Get
            Return Me.m_typeData
        End Get
    End Property

    ''' <summary>Get the aggregate function type</summary>
    Public ReadOnly Property AggregateType() As DortaTra.DataStructures.DataSets.AggregateFunctionType
        Get
            Return Me.m_typeAggregate
        End Get
    End Property

#End Region

#Region "Public Methods "
    ''' <summary>Get the hash code</summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.m_iHashCode
    End Function

    ''' <summary>Tests if key is equal to this object</summary>
    ''' <param name="key">The object to compare by value against</param>
    Public Overloads Function Equals(ByVal key As DataSetKey) As Boolean
        If key Is Nothing Then
            Return False
        End If

        ' Unequal hashes rule out equality because the hash is built only from the fields compared
        ' below, provided DataType and AggregateFunctionType hash consistently with their Equals.
        If Me.m_iHashCode <> key.m_iHashCode Then
            Return False
        End If

        ' Different keys can share a hash, so all five fields are still compared.
        Return (Me.m_iInstrumentID = key.m_iInstrumentID AndAlso _
            Me.m_iLocationID = key.m_iLocationID AndAlso _
            Me.m_siChannel = key.m_siChannel AndAlso _
                Me.m_typeData.Equals(key.m_typeData) AndAlso _
                Me.m_typeAggregate.Equals(key.m_typeAggregate))
    End Function

    ''' <summary>Tests if input parameter "obj" is equal to this object</summary>
    ''' <param name="obj">The object to compare by value against</param>
    Public Overrides Overloads Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing Then Return False
        ' Only a DataSetKey can be equal; any other type gives False.
        If TypeOf obj Is DataSetKey Then
            Return Equals(CType(obj, DataSetKey))
        Else
            Return False
        End If
    End Function


#End Region

End Class
End Namespace
