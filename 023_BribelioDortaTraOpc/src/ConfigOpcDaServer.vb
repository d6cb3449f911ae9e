''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : ConfigOpcDaServer
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Configuration data for the OPC Data Access server: its identity and its items.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ConfigOpcDaServer
    Implements ICloneable, IDisposable

    ''' <summary>
    ''' Occurs when an item has been added to the items.
    ''' </summary>
    Public Event AddedItem As EventHandler(Of EventArgsConfigOpcDaItem)

    ''' <summary>
    ''' Occurs when the data of one of the items has been set.
    ''' </summary>
    Public Event UpdatedItem As EventHandler(Of EventArgsConfigOpcDaItem)

    ''' <summary>
    ''' Occurs when an item has been removed from the items. Items are only removed by
    ''' CopyFrom and Dispose, which raise no events.
    ''' </summary>
    Public Event RemovedItem As EventHandler(Of EventArgsConfigOpcDaItem)

    Public Sub New()
        MyBase.New()
        Me.m_items = New ConfigOpcDaItemCollection(Me)
    End Sub

    Public Property ServerClassID() As Guid
        Get
            Return Me.m_guidServerClassID
        End Get
        Set(value As Guid)
            Me.m_guidServerClassID = value
        End Set
    End Property

    Public Property AppClassID() As Guid
        Get
            Return Me.m_guidAppClassID
        End Get
        Set(value As Guid)
            Me.m_guidAppClassID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.m_sName
        End Get
        Set(value As String)
            Me.m_sName = value
        End Set
    End Property

    Public Property NameAndVersion() As String
        Get
            Return Me.m_sNameAndVersion
        End Get
        Set(value As String)
            Me.m_sNameAndVersion = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return Me.m_sDescription
        End Get
        Set(value As String)
            Me.m_sDescription = value
        End Set
    End Property

    ''' <summary>
    ''' The DA items, found by name or enumerated in the order they were added.
    ''' </summary>
    Public ReadOnly Property Items() As ConfigOpcDaItemCollection
        Get
            Return Me.m_items
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Creates a copy whose items are copies too, so later changes to either side
    ''' do not reach the other. The copy has no event subscribers.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim cfgClone As New ConfigOpcDaServer
        cfgClone.CopyFrom(Me)
        Return cfgClone
    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Replaces the data and items of this object with copies of those of another.
    ''' No item events are raised.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Sub CopyFrom(cfg As ConfigOpcDaServer)
        If cfg Is Nothing Then
            Throw New ArgumentNullException("cfg")
        End If

        Me.m_guidServerClassID = cfg.m_guidServerClassID
        Me.m_guidAppClassID = cfg.m_guidAppClassID
        Me.m_sName = cfg.m_sName
        Me.m_sNameAndVersion = cfg.m_sNameAndVersion
        Me.m_sDescription = cfg.m_sDescription

        Me.m_items.Clear()
        For Each cfgItem As ConfigOpcDaItem In cfg.m_items
            Me.m_items.Add(New ConfigOpcDaItem(cfgItem.Handle, cfgItem.Name, cfgItem.Data), False)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Me.m_items.Clear()
    End Sub

    Friend Sub OnAddedItem(cfgItem As ConfigOpcDaItem)
        RaiseEvent AddedItem(Me, New EventArgsConfigOpcDaItem(cfgItem))
    End Sub

    Friend Sub OnUpdatedItem(cfgItem As ConfigOpcDaItem)
        RaiseEvent UpdatedItem(Me, New EventArgsConfigOpcDaItem(cfgItem))
    End Sub

#Region " Implementation "

    Private m_guidServerClassID As Guid = Guid.Empty
    Private m_guidAppClassID As Guid = Guid.Empty
    Private m_sName As String = String.Empty
    Private m_sNameAndVersion As String = String.Empty
    Private m_sDescription As String = String.Empty
    Private m_items As ConfigOpcDaItemCollection

#End Region

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : ConfigOpcDaItemCollection
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' The items of a DA server, indexed by name and kept in the order added.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ConfigOpcDaItemCollection
    Implements IEnumerable

    Friend Sub New(owner As ConfigOpcDaServer)
        MyBase.New()
        Me.m_owner = owner
    End Sub

    ''' <summary>
    ''' Returns the item with the given name, or Nothing when there is none.
    ''' </summary>
    Default Public ReadOnly Property Item(sName As String) As ConfigOpcDaItem
        Get
            Dim cfgItem As ConfigOpcDaItem = Nothing
            If sName IsNot Nothing Then
                Me.m_dictByName.TryGetValue(sName, cfgItem)
            End If
            Return cfgItem
        End Get
    End Property

    ''' <summary>
    ''' Returns a handle that no item in the collection has yet: one more than the
    ''' highest handle in use, starting at 1.
    ''' </summary>
    Public Function CreateUniqueHandle() As Integer
        Dim iHandle As Integer = 0
        For Each cfgItem As ConfigOpcDaItem In Me.m_list
            If cfgItem.Handle > iHandle Then
                iHandle = cfgItem.Handle
            End If
        Next
        Return iHandle + 1
    End Function

    ''' <summary>
    ''' Adds an item, replacing any item of the same name. Nothing is ignored.
    ''' </summary>
    Public Sub Add(cfgItem As ConfigOpcDaItem)
        Me.Add(cfgItem, True)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me.m_list.GetEnumerator()
    End Function

    Friend Sub Add(cfgItem As ConfigOpcDaItem, bRaiseEvent As Boolean)
        If cfgItem Is Nothing Then
            Return
        End If
        Dim cfgOld As ConfigOpcDaItem = Me.Item(cfgItem.Name)
        If cfgOld IsNot Nothing Then
            Me.m_list.Remove(cfgOld)
            cfgOld.Owner = Nothing
        End If
        Me.m_dictByName(cfgItem.Name) = cfgItem
        Me.m_list.Add(cfgItem)
        cfgItem.Owner = Me.m_owner
        If bRaiseEvent Then
            Me.m_owner.OnAddedItem(cfgItem)
        End If
    End Sub

    Friend Sub Clear()
        For Each cfgItem As ConfigOpcDaItem In Me.m_list
            cfgItem.Owner = Nothing
        Next
        Me.m_list.Clear()
        Me.m_dictByName.Clear()
    End Sub

#Region " Implementation "

    Private m_owner As ConfigOpcDaServer
    Private m_list As New List(Of ConfigOpcDaItem)
    Private m_dictByName As New Dictionary(Of String, ConfigOpcDaItem)

#End Region

End Class


''' -----------------------------------------------------------------------------
''' Project	 : OPC_Server
''' Class	 : ConfigOpcDaItem
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' One DA item: its handle, its name and its current data. Setting the data
''' raises UpdatedItem on the server the item belongs to.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ConfigOpcDaItem

    Public Sub New(iHandle As Integer, sName As String, data As OpcDaItemData)
        MyBase.New()
        Me.m_iHandle = iHandle
        Me.m_sName = sName
        Me.m_data = data
    End Sub

    Public ReadOnly Property Handle() As Integer
        Get
            Return Me.m_iHandle
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return Me.m_sName
        End Get
    End Property

    Public Property Data() As OpcDaItemData
        Get
            Return Me.m_data
        End Get
        Set(value As OpcDaItemData)
            Me.m_data = value
            If Me.m_owner IsNot Nothing Then
                Me.m_owner.OnUpdatedItem(Me)
            End If
        End Set
    End Property

    Friend Property Owner() As ConfigOpcDaServer
        Get
            Return Me.m_owner
        End Get
        Set(value As ConfigOpcDaServer)
            Me.m_owner = value
        End Set
    End Property

#Region " Implementation "

    Private m_iHandle As Integer
    Private m_sName As String
    Private m_data As OpcDaItemData
    Private m_owner As ConfigOpcDaServer

#End Region

End Class
