Namespace Alarming
''' <summary>
'''  DataCollection class for ConfigAlarmTrigger
''' </summary>
''' <remarks>
''' Collection of Alarm Triggers.  Useful to have throughout LmsQuantum
''' application.
''' </remarks>
Public Class ConfigAlarmTriggerCollection
    Implements ICollection
#Region "Events"
    ''' <summary>
    ''' about to add a new item
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AddingItem As EventHandler(Of EventArgsConfigAlarmTrigger)

    ''' <summary>
    ''' item was added
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AddedItem As EventHandler(Of EventArgsConfigAlarmTrigger)

    ''' <summary>
    ''' item was removed
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RemovedItem As EventHandler(Of EventArgsConfigAlarmTrigger)
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Triggers are keyed by AlarmTriggerID. 16 is only the starting capacity.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        m_hashConfigs = New Hashtable(16)
    End Sub
#End Region

#Region "AddAlarmTrigger Functions"
    ''' <summary>
    ''' Add a trigger to the collection
    ''' </summary>
    ''' <param name="cfg"></param>
    ''' <remarks>
    ''' Returns true if added, false if not.
    ''' </remarks>
    Public Function Add(ByVal cfg As ConfigAlarmTrigger) As Boolean
        ' At most one trigger per ID is held. Several new triggers that still carry InvalidID (-1)
        ' cannot coexist: only the first one is added.
        If m_hashConfigs Is Nothing OrElse cfg Is Nothing Then Return False

        ' Make sure that it isn't already added.  Note:  Contains(...)
        ' checks to see whether its ID is in the list.
        If Contains(cfg.AlarmTriggerID) Then Return False

        ' Fire our AddingItem event.
        Dim eac As New EventArgsConfigAlarmTrigger(cfg)
        ' The key is read again after the handlers run. If a handler changes cfg.AlarmTriggerID,
        ' the new ID is both the key checked and the key stored.
        RaiseEvent AddingItem(Me, eac)

        ' Make sure that it still isn't in the collection (just in case
        ' someone actually added it in their AddingItem event handler
        ' --or-- another thread added it).
        If Contains(cfg.AlarmTriggerID) Then Return False

        ' Add our item & raise our AddedItem event
        m_hashConfigs.Add(cfg.AlarmTriggerID, cfg)
        ' AddedItem receives the same event-args instance that was passed to AddingItem.
        RaiseEvent AddedItem(Me, eac)

        Return True
    End Function
#End Region

    ''' <summary>
    ''' Remove an AlarmTrigger from the AlarmTrigger collection
    ''' </summary>
    ''' <param name="iAlarmTriggerID">(In) The ID of the AlarmTrigger to be
    ''' removed from this instance of the AlarmTrigger collection.</param>
    ''' <returns>True (success) if the AlarmTrigger was successfully
    ''' removed from this instance of the AlarmTrigger collection.</returns>
    ''' <remarks></remarks>
    Public Function Remove(ByVal iAlarmTriggerID As Integer) As Boolean
        ' An unknown ID returns False and raises no RemovedItem event.
        Dim cfg As ConfigAlarmTrigger = Me.Item(iAlarmTriggerID)
        If cfg Is Nothing Then Return False
        m_hashConfigs.Remove(iAlarmTriggerID)
        RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTrigger(cfg))
        Return True
    End Function

#Region "Item(...) properties/functions"
    ''' <summary>
    ''' Retrieves the configuration with the specified ID.
    ''' </summary>
    ''' <value>ConfigAlarmTrigger</value>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal iAlarmTriggerID As Integer) As ConfigAlarmTrigger
        Get
            If Me.m_hashConfigs Is Nothing Then Return Nothing
            ' A missing key makes the Hashtable return Nothing, so an unknown ID yields Nothing.
            Return CType(Me.m_hashConfigs.Item(iAlarmTriggerID), ConfigAlarmTrigger)
        End Get
    End Property

    Public Function GetByName(ByVal sName As String) As ConfigAlarmTrigger
        ' The match is case-insensitive through culture-sensitive ToLower. If two triggers share a
        ' name, which one is returned depends on Hashtable order.
        If sName Is Nothing OrElse sName.Length <= 0 Then Return Nothing
        sName = sName.ToLower
        For Each cfg As ConfigAlarmTrigger In Me
            If cfg IsNot Nothing AndAlso cfg.Name.ToLower.Equals(sName) Then Return cfg
        Next
        Return Nothing
    End Function

#End Region

    Public Function GetTriggersOfType(ByVal typeTrigger As AlarmTriggerType) _
    As ConfigAlarmTriggerCollection
        ' The result is a separate collection that holds the same trigger objects. Its events are
        ' raised on the result, not on this collection.
        Dim ret As New ConfigAlarmTriggerCollection

        ' Enumerate the AlarmTriggers in *this* collection.  Add all "type of interest" to our
        ' return collection.
        For Each cfg As ConfigAlarmTrigger In Me
            If cfg Is Nothing Then Continue For
            If cfg.TriggerType.Equals(typeTrigger) Then _
                ret.Add(cfg)
        Next
        Return ret
    End Function

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            If Me.m_hashConfigs Is Nothing Then Return 0
            Return Me.m_hashConfigs.Count
        End Get
    End Property

    Public Function Contains(ByVal iAlarmTriggerID As Integer) As Boolean
        If Me.m_hashConfigs Is Nothing Then Return False
        Return Me.m_hashConfigs.Contains(iAlarmTriggerID)
    End Function

#Region "GetEnumerator function"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        If Me.m_hashConfigs Is Nothing Then Return Nothing
        ' Values come back in Hashtable order, which is neither insertion order nor ID order.
        Return Me.m_hashConfigs.Values.GetEnumerator
    End Function

    Private m_hashConfigs As Hashtable
#End Region

    Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
        If Me.m_hashConfigs Is Nothing Then Return
        ' Hashtable.CopyTo writes DictionaryEntry values, not ConfigAlarmTrigger objects. The
        ' target array must accept them.
        Me.m_hashConfigs.CopyTo(array, iArrayIndex)
    End Sub

    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            If Me.m_hashConfigs Is Nothing Then Return False
            Return Me.m_hashConfigs.IsSynchronized
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            If Me.m_hashConfigs Is Nothing Then Return Nothing
            Return Me.m_hashConfigs.SyncRoot
        End Get
    End Property
End Class
End Namespace
