Imports DortaTra.Core
Imports System.Collections.ObjectModel
Imports System.Reflection

Namespace Statuses
  ''' <summary>
  ''' The complete set of possible status types. Since a status is uniquely
  ''' identified by using a StateTypes structure as the Key to the ParentToStateTypes
  ''' dictionary, it is IMPERATIVE that the formal definitions be not ambiguous.
  ''' For instance, if the UI is presenting the status of an alarm group can
  ''' be all OK, able to be Disarmed, and Armed. Now, there could be two types of
  ''' object that could have these three simple states, an Enum object and an AlarmGroup.
  ''' However, these two object could not be represented using the same State object
  ''' since the State structure cannot define both a namespace and the individual
  ''' state that is associated with that namespace.
  ''' </summary>
  Public Class StatusTypes

#Region " Constructors & Initializers "

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region 'Constructors & Initializers

#Region " Properties "

    ''' <summary>
    ''' System status. Such as Memory usage, junction temp, etc.
    ''' </summary>
    Public Shared ReadOnly System As StatusType = New StatusType(StatusTypeStrings.System)

    ''' <summary>
    '''   Status of the alarm group. This alarm group is defined by a preset collection
    '''   of monitored parameters whose status is included in the alarm group status.
    ''' </summary>
    Public Shared ReadOnly AlarmGroup As StatusType = New StatusType(StatusTypeStrings.AlarmGroup)

    ''' <summary>
    ''' Status of a real time instrument.
    ''' </summary>
    Public Shared ReadOnly RealTimeInstrument As StatusType = New StatusType(StatusTypeStrings.RealTimeInstrument)

    ''' <summary>
    ''' Built on first read and kept for the rest of the process.
    ''' </summary>
    Private Shared s_colKeys As ReadOnlyCollection(Of StatusType)

    ''' <summary>
    ''' Collection of root level types. This collection is meant to be used in the
    ''' UI to define the user interface from the top to bottom of the hierarchy.
    ''' </summary>
    Public Shared ReadOnly Property Collection() As IEnumerable(Of StatusType)
      Get
        If IsNothing(s_colKeys) Then
          Dim colKeys As New List(Of StatusType)
          ' Every public Shared StatusType field of this class is listed, so a new one is picked
          ' up with no other change.
          For Each field As FieldInfo In GetType(StatusTypes).GetFields
            ' The type check leaves out s_colKeys and any field of another type.
            If field IsNot Nothing AndAlso field.FieldType.Equals(GetType(StatusType)) AndAlso field.IsPublic Then
              ' Nothing is passed as the target because the fields are Shared.
              colKeys.Add(DirectCast(field.GetValue(Nothing), StatusType))
            End If
          Next
          ' Wrapped read-only so callers cannot add or remove entries in the shared list.
          s_colKeys = New ReadOnlyCollection(Of StatusType)(colKeys)
        End If
        Return s_colKeys
      End Get
    End Property

#End Region 'Properties

  End Class 'StatusTypes
End Namespace
