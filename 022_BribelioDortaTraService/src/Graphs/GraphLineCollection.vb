' Holds ConfigGraphLine objects in a Hashtable keyed by LineType, so the collection has at most
' one line per ControlLineType. Lines can be looked up either by that type, which goes directly to
' the table, or by their integer ID, which scans the values. Add and Remove raise events that
' carry no details of the item.
Imports System.Collections



Namespace Graphs
Public Class GraphLineCollection
    Implements System.Collections.ICollection, IEnumerable

#Region "Ctor"

    Public Sub New()
    End Sub

#End Region 'Ctor

#Region "Members"

    Private m_hashConfigs As New Hashtable(8)

    ''' <summary>
    ''' Both events send EventArgs.Empty, so a handler has to read the collection again to find out
    ''' what changed.
    ''' </summary>
    Public Event AddedItem As EventHandler(Of EventArgs)
    Public Event RemovedItem As EventHandler(Of EventArgs)

    Public Function Add(ByVal cfg As ConfigGraphLine) As Boolean
        If m_hashConfigs Is Nothing OrElse cfg Is Nothing Then Return False
        ' A second line with the same LineType is refused even if its ID is different.
        If Me.Contains(cfg.LineType) Then Return False 'config is already in collection
        m_hashConfigs.Add(cfg.LineType, cfg)
        RaiseEvent AddedItem(Me, EventArgs.Empty)
        Return True
    End Function
    Public Function Remove(ByVal iType As ControlLineType) As Boolean
        If Me.Item(iType) Is Nothing Then Return False
        m_hashConfigs.Remove(iType)
        RaiseEvent RemovedItem(Me, EventArgs.Empty)
        Return True
    End Function
    ''' <summary>
    ''' Unlike Add and Remove, this raises no RemovedItem event, so listeners are not told the lines
    ''' are gone.
    ''' </summary>
    Public Sub Clear()
        If m_hashConfigs Is Nothing Then Return
        m_hashConfigs.Clear()
    End Sub
    Default Public ReadOnly Property Item(ByVal iType As ControlLineType) As ConfigGraphLine
        Get
            If m_hashConfigs Is Nothing Then Return Nothing
            Return DirectCast(m_hashConfigs.Item(iType), ConfigGraphLine)
        End Get
    End Property
    ''' <summary>
    ''' Overload resolution decides the lookup: a ControlLineType argument uses the table key, while
    ''' an Integer argument searches the values for a matching ID and returns the first match, or
    ''' Nothing if none matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal iLineID As Integer) As ConfigGraphLine
        Get
            If m_hashConfigs Is Nothing Then Return Nothing
            For Each cfgItem As ConfigGraphLine In Me 'search collection for item with specified LineID
                If cfgItem Is Nothing Then Continue For
                If iLineID = cfgItem.ID Then Return cfgItem
            Next cfgItem
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            If m_hashConfigs Is Nothing Then Return 0
            Return m_hashConfigs.Count
        End Get
    End Property
    Public Function Contains(ByVal iType As ControlLineType) As Boolean
        If m_hashConfigs Is Nothing Then Return False
        Return m_hashConfigs.Contains(iType)
    End Function
    ''' <summary>
    ''' Goes through the ID scan in Item, so it costs one pass over the values per call.
    ''' </summary>
    Public Function Contains(ByVal iLineID As Integer) As Boolean
        If Me.Item(iLineID) Is Nothing Then Return False
        Return True
    End Function

#End Region 'Members

#Region "Enumeration"

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        If m_hashConfigs Is Nothing Then Return Nothing
        Return m_hashConfigs.Values.GetEnumerator()
    End Function

#End Region 'Enumeration

#Region "ICollection"

    Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
        If m_hashConfigs Is Nothing Then Return
        m_hashConfigs.Values.CopyTo(array, iArrayIndex)
    End Sub
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            If m_hashConfigs Is Nothing Then Return False
            Return m_hashConfigs.IsSynchronized
        End Get
    End Property
    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            If m_hashConfigs Is Nothing Then Return Nothing
            Return m_hashConfigs.SyncRoot
        End Get
    End Property

#End Region 'ICollection

End Class
End Namespace
