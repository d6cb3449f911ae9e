Imports System.Runtime.CompilerServices
Imports DortaTra.Core

Namespace DataSets
''' <summary>A data set</summary>
Public Class DataSet

#Region "Traditional Fields Public Properties"
    Private m_cfgDataSet As ConfigDataSet
    Private m_unitsData As Units
    Private m_colData As DataPointCollection
#End Region

#Region "Private Class: DataPointCollection"
    ''' <summary>A collection of data points</summary>
    Private Class DataPointCollection

#Region "Traditional Fields Public Properties"
        ''' <summary>
        ''' Points live in a list of fixed arrays; growing adds a new array and never copies points
        ''' already stored.
        ''' </summary>
        Private m_lstDataArrays As ArrayList
        Private m_iDataPointCount As Integer
        ''' <summary>
        ''' Capacity is the sum of all array lengths, and the point count never exceeds it.
        ''' </summary>
        Private m_iCapacity As Integer
#End Region

#Region "Constructor Destructor"
        ''' <summary>Class constructor</summary>
        Public Sub New()
            m_lstDataArrays = New ArrayList
            m_iDataPointCount = 0
            m_iCapacity = 0
        End Sub

        ''' <summary>Add a data point</summary>
        ''' <param name="data">the object to add to the collection</param>
        Public Function Add(ByVal data As DataPoint) As Boolean

            If m_lstDataArrays Is Nothing Then
                Return False
            End If

            Dim daBuf() As DataPoint
            ' A new array is added only when every existing slot is filled.
            If (m_iDataPointCount + 1) > m_iCapacity Then
                Dim iArraySize As Integer         'the size of the extension array

                If m_lstDataArrays.Count <= 0 Then
                    iArraySize = 64
                Else
                    ' Sizes run 64, 64, 128, 256, 512, 1024, then 2048 each, so capacity doubles
                    ' up to 4096 and then grows by 2048 at a time.
                    iArraySize = m_iCapacity      'add double the existing capacity
                End If

                'make sure the extension array size is at most 2048
                If iArraySize > 2048 Then iArraySize = 2048     'limit extension array size to 2k

                'add the new data array
                ReDim daBuf(iArraySize - 1)
                m_lstDataArrays.Add(daBuf)
                m_iCapacity += iArraySize
            End If

            ' Writes always go to the last array, since all earlier ones are full.
            daBuf = m_lstDataArrays.Item(m_lstDataArrays.Count - 1)
            If daBuf Is Nothing Then Return False

            Dim iBufIndex As Integer
            ' Slots before the last array equal capacity minus its length. With arrays 64, 64, 128
            ' (capacity 256) holding 200 points, the next point goes to 200 - 128 = 72.
            iBufIndex = m_iDataPointCount - (m_iCapacity - daBuf.Length)
            daBuf(iBufIndex) = data
            m_iDataPointCount += 1

            Return True
        End Function

        ''' <summary>Clear the collection</summary>
        Public Sub Clear()

            If m_lstDataArrays IsNot Nothing Then
                ' Every array is dropped, so the next Add starts again with an array of 64.
                m_lstDataArrays.Clear()
            End If

            m_iDataPointCount = 0
            m_iCapacity = 0
        End Sub

        ''' <summary>Get a data point by index</summary>
        ''' <param name="iIndex">the index of data point to get</param>
        Public Function Item(ByVal iIndex As Integer) As DataPoint
            If m_lstDataArrays Is Nothing Then
                ' #12:00:00 AM# is Date.MinValue, a time stamp DataSet.Add never stores, so this
                ' placeholder cannot match a real point.
                Return New DataPoint(0.0, #12:00:00 AM#, New Status(StatusBits.None))
            End If

            If iIndex < 0 OrElse iIndex >= m_iDataPointCount Then
                Return New DataPoint(0.0, #12:00:00 AM#, New Status(StatusBits.None))
            End If

            ' Walks the arrays subtracting their lengths; with arrays 64, 64, 128, index 100
            ' becomes slot 36 of the second array.
            For Each daBuf As DataPoint() In m_lstDataArrays
                If daBuf Is Nothing Then Continue For
                If iIndex < daBuf.Length Then Return daBuf(iIndex)
                iIndex -= daBuf.Length
            Next

            Return New DataPoint(0.0, #12:00:00 AM#, New Status(StatusBits.None))
        End Function

        ''' <summary>Get the number of objects in the collection</summary>
        Public Function Count() As Integer

            Return m_iDataPointCount

        End Function

#End Region

    End Class
#End Region

#Region "Class: DataSetIndex"
    ''' <summary>Defines an index into a data set WARNING: Not thread safe!!</summary>
    Public Class DataSetIndex

#Region "Traditional Fields Public Properties"
        Private m_dataSet As DataSet
        Private m_iIndex As Integer
#End Region

#Region "Constructor Destructor"
        ''' <summary>Class constructor</summary>
        ''' <param name="ds">the data set to index</param>
        Public Sub New(ByVal ds As DataSet)
            ' -1 means no position; Next and Prev leave -1 unchanged, so navigation starts with
            ' First or Last.
            m_iIndex = -1
            m_dataSet = ds
        End Sub
#End Region

#Region "Index Navigation"

        ''' <summary>Navigate to first index</summary>
        Public Sub First()
            If m_dataSet Is Nothing Then
                m_iIndex = -1
            ElseIf m_dataSet.Count <= 0 Then
                m_iIndex = -1
            Else
                m_iIndex = 0
            End If
        End Sub


        ''' <summary>Navigate to last index</summary>
        Public Sub Last()
            If m_dataSet Is Nothing Then
                m_iIndex = -1
            Else
                ' On an empty set Count - 1 gives -1, the no-position value.
                m_iIndex = m_dataSet.Count - 1
            End If
        End Sub

        ''' <summary>Navigate to next index</summary>
        Public Sub [Next]()
            If m_dataSet Is Nothing Then
                m_iIndex = -1
            ElseIf m_iIndex >= 0 Then
                m_iIndex += 1
                ' Stepping past the end resets to -1 rather than stopping at the last point.
                If m_iIndex >= m_dataSet.Count Then
                    m_iIndex = -1
                End If
            End If
        End Sub

        ''' <summary>Navigate to previous index</summary>
        Public Sub Prev()
            If m_dataSet Is Nothing Then
                m_iIndex = -1
            ElseIf m_iIndex >= 0 Then
                If m_dataSet.Count <= 0 Then
                    m_iIndex = -1
                Else
                    ' Stepping back from 0 gives -1.
                    m_iIndex -= 1
                End If
            End If
        End Sub

        ''' <summary>The index value</summary>
        Public ReadOnly Property Index() As Integer
            Get
                Return m_iIndex
            End Get
        End Property

        ''' <summary>If the index is valid</summary>
        Public Function IsValid() As Boolean
            If m_dataSet Is Nothing Then
                Return False
            ElseIf m_iIndex < 0 OrElse m_iIndex >= m_dataSet.Count Then
                Return False
            Else
                Return True
            End If
        End Function
#End Region

    End Class
#End Region

#Region "Constructor & Destructor"
    ''' <summary>Class constructor, creates a store of a complete ConfigDataSet of measured data data</summary>
    ''' <param name="cfgDataSet">the configuration data</param>
    ''' <remarks>Allows a minimum cost on memory segregation and increase in performance of client applications</remarks>
    Public Sub New(ByVal cfgDataSet As ConfigDataSet)

        m_cfgDataSet = cfgDataSet
        ' A missing configuration is allowed, and the units then start as None.
        If m_cfgDataSet Is Nothing Then
            m_unitsData = UnitTypes.None
        Else
            m_unitsData = m_cfgDataSet.Units
        End If

        m_colData = New DataPointCollection
        ' Each set owns one stored index that refers back to the set itself.
        m_indexStored = New DataSetIndex(Me)

    End Sub
#End Region

#Region "Read-Only Properties"

    ''' <summary>Get the configuration data set</summary>
    Public ReadOnly Property Config() As ConfigDataSet
        Get
            Return m_cfgDataSet
        End Get
    End Property

    ''' <summary>The units for the data</summary>
    Public Property Units() As Units
        Get
            Return m_unitsData
        End Get
        Set(ByVal value As Units)
            ' Units can be changed here without changing the configuration's units.
            m_unitsData = value
        End Set
    End Property

    ''' <summary>Normal precision value</summary>
    ''' <param name="iIndex">the index</param>
    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As DataPoint
        Get
            If m_colData Is Nothing Then
                ' Nothing as a DateTime is Date.MinValue, the same placeholder time stamp the
                ' point collection returns.
                Return New DataPoint(0.0, Nothing, New Status(StatusBits.None))
            Else
                Return m_colData.Item(iIndex)
            End If
        End Get
    End Property

    ''' <summary>Add a data point</summary>
    ''' <param name="dValue">The value of the data point</param>
    ''' <param name="dtTimeStamp">The data point time stamp</param>
    ''' <param name="statusData">The data point status</param>
    Public Function Add(ByVal dValue As Double, ByVal dtTimeStamp As DateTime, ByVal statusData As Status) As Boolean

        Return Add(New DataPoint(dValue, dtTimeStamp, statusData))

    End Function

    ''' <summary>Add a data point</summary>
    ''' <param name="dpValue">The data point to add</param>
    Public Function Add(ByVal dpValue As DataPoint) As Boolean

        If m_colData Is Nothing Then
            Return False
        ElseIf Date.Compare(Date.MinValue, dpValue.TimeStamp) = 0 Then
            Return False
        Else
            Return m_colData.Add(dpValue)
        End If

    End Function

    ''' <summary>Clear the collection</summary>
    Public Sub Clear()

        If m_colData Is Nothing Then
            Exit Sub
        End If

        m_colData.Clear()

    End Sub


    ''' <summary>The number of data points in this dataset</summary>
    Public ReadOnly Property Count() As Integer

        Get

            If m_colData Is Nothing Then
                Return 0
            Else
                Return m_colData.Count
            End If

        End Get
    End Property

    ''' <summary>Stored Data Index</summary>
    Public ReadOnly Property StoredIndex() As DataSetIndex
        Get
            Return m_indexStored
        End Get
    End Property
    Private m_indexStored As DataSetIndex
#End Region

End Class
End Namespace
