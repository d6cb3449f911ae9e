Imports DortaTra.Core

Namespace Statuses
  ''' <summary>
  ''' Readonly collection of StateStatus objects.
  ''' </summary>
  Public Class ReadOnlyCurrentStateStatusCollection : Implements IEnumerable(Of CurrentStateStatus)
#Region " Fields "

    ''' <summary>
    ''' Stored by reference, not copied, so later changes to the wrapped collection show through
    ''' this view.
    ''' </summary>
    Private m_collection As CurrentStateStatusCollection

#End Region 'Fields

#Region " Constructor "

    ''' <summary>
    ''' Create a new instance of the read only state status collection object.
    ''' </summary>
    Public Sub New(ByVal collection As CurrentStateStatusCollection)
      ' Nothing is accepted here; in that case Item and GetItemByStatusKey return Nothing instead
      ' of a status.
      m_collection = collection
    End Sub

#End Region 'Constructor

#Region " Properties "

    ''' <summary>
    ''' Get the status associated with the specified key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As StatusKey) As CurrentStateStatus
      Get
        ' Without a wrapped collection there is nothing to look up, so Nothing is returned.
        If IsNothing(m_collection) Then
          Return Nothing
        Else
          Return m_collection.Item(key)
        End If
      End Get
    End Property
    ''' <summary>
    ''' Get the CurrentStateStatus object that has the specified key.
    ''' </summary>
    Public Function GetItemByStatusKey(ByVal key As StatusKey) As CurrentStateStatus
      ' Same lookup as the default Item property, under a name that can be called explicitly.
      If IsNothing(m_collection) Then
        Return Nothing
      Else
        Return m_collection.Item(key)
      End If
    End Function

    ''' <summary>
    ''' Reads the status objects of the StatusType.
    ''' </summary>
    Public Function GetStatusesOfType(ByVal typeStatus As StatusType) As CurrentStateStatusCollection
      If IsNothing(m_collection) Then Return Nothing
      Return m_collection.GetStatusesOfType(typeStatus)
    End Function

    ''' <summary>
    ''' Reads the status objects of the StateType.
    ''' </summary>
    Public Function GetStatusesOfType(ByVal typeState As StateType) As CurrentStateStatusCollection
      If IsNothing(m_collection) Then Return Nothing
      Return m_collection.GetStatusesOfType(typeState)
    End Function

    ''' <summary>
    ''' Count of the status objects in the collection.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
      Get
        If IsNothing(m_collection) Then Return 0
        Return m_collection.Count
      End Get
    End Property

#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Returns true if the collection contains a status object with the
    ''' specified key.
    ''' </summary>
    Public Function ContainsKey(ByVal key As StatusKey) As Boolean
      If IsNothing(m_collection) Then Return False
      Return m_collection.ContainsKey(key)
    End Function

    ''' <summary>
    ''' Returns true if the collection contains the specified status object.
    ''' </summary>
    Public Function Contains(ByVal status As CurrentStateStatus) As Boolean
      If IsNothing(m_collection) Then Return False
      Return m_collection.Contains(status)
    End Function

    Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of CurrentStateStatus) Implements System.Collections.Generic.IEnumerable(Of CurrentStateStatus).GetEnumerator
      ' Enumerates the wrapped collection directly, so its order and contents are what callers
      ' see.
      If IsNothing(m_collection) Then Return System.Linq.Enumerable.Empty(Of CurrentStateStatus)().GetEnumerator()
      Return m_collection.GetEnumerator
    End Function

    ''' <summary>
    ''' The non-generic interface reuses the generic enumerator, so both enumerate the same items.
    ''' </summary>
    Public Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
      Return GetEnumerator()
    End Function

#End Region 'Methods

  End Class 'ReadOnlyCurrentStateStatusCollection
End Namespace
