Imports DortaTra.Core

Namespace Statuses
  ''' <summary>
  ''' String names identifying each of the possible status types.
  ''' </summary>
  Public Class StatusTypeStrings

#Region " Constants "

    ''' <summary>
    ''' System status. Such as Memory usage, junction temp, etc.
    ''' </summary>
    Public Const System As String = "System"

    ''' <summary>
    '''   Status of the alarm group. This alarm group is defined by a preset collection
    '''   of monitored parameters whose status is included in the alarm group status.
    ''' </summary>
    Public Const AlarmGroup As String = "AlarmGroup"

    ''' <summary>
    ''' Status of a real time instrument.
    ''' </summary>
    Public Const RealTimeInstrument As String = "RealTimeInstrument"

#End Region 'Constants

#Region " Constructors "

    ''' <summary>
    ''' Private constructor
    ''' </summary>
    Private Sub New()
    End Sub

#End Region 'Constructors

  End Class 'StatusTypeStrings

  ''' <summary>
  ''' A status cannot exist unless all the information for the status is known. There are possibly
  ''' many possible types of status objects that may exist. Each status object is uniquely identified
  ''' by its associated status object. Also, in order to id
  ''' to have two status object in the same collection, each status object needs to be unique.
  ''' </summary>
  Public Structure StatusType

#Region " Fields "

    ''' <summary>
    ''' Always trimmed and never Nothing after construction; equality and hashing use this exact
    ''' string.
    ''' </summary>
    Private m_sType As String

#End Region 'Fields

#Region " Constructors & Initializers "

    ''' <summary>
    ''' Create the object given its string type.
    ''' </summary>
    Public Sub New(ByVal sStatusType As String)
      ' Nothing becomes the empty string, so equality and hashing never see Nothing.
      If IsNothing(sStatusType) Then
        sStatusType = String.Empty
      End If

      ' Trimming makes " System " equal to StatusTypes.System.
      m_sType = sStatusType.Trim
    End Sub

#End Region 'Constructors & Initializers

#Region " Properties "

    ''' <summary>
    ''' Read the type as a string.
    ''' </summary>
    Public ReadOnly Property TypeString() As String
      Get
        Return m_sType
      End Get
    End Property

    ''' <summary>
    ''' Convert to the name.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return Me.Name
    End Function

    ''' <summary>
    ''' Get the name of this status type.
    ''' </summary>
    Public ReadOnly Property Name() As String
      Get
        ' Comparison is ordinal and case-sensitive, so "system" matches none of these branches.
        If m_sType.Equals(StatusTypeStrings.System, StringComparison.Ordinal) Then
          Return Strings.StatusTypeSystem
        ElseIf m_sType.Equals(StatusTypeStrings.AlarmGroup, StringComparison.Ordinal) Then
          Return Strings.StatusTypeAlarmGroup
        ElseIf m_sType.Equals(StatusTypeStrings.RealTimeInstrument, StringComparison.Ordinal) Then
          Return Strings.StatusTypeRealTimeInstrument
        Else
          ' Any type besides System, AlarmGroup and RealTimeInstrument throws here, and so does
          ' ToString, which calls Name. A new status type needs a branch here.
          Dim sError As String = "StatusType '" & m_sType & "' does not have a localized name."
          Throw New NotImplementedException(sError)
        End If
      End Get
    End Property

#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' Determine the hash code.
    ''' </summary>
    Public Overloads Overrides Function GetHashCode() As Integer
      ' Must stay consistent with Equals: both use only the trimmed type string.
      Return If(m_sType, String.Empty).GetHashCode
    End Function

    ''' <summary>
    ''' Define equals.
    ''' </summary>
    Public Overloads Function Equals(ByVal typeStatus As StatusType) As Boolean
      ' String.Equals(String) is ordinal and case-sensitive.
      Return String.Equals(If(m_sType, String.Empty), If(typeStatus.m_sType, String.Empty))
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      ' Only a boxed StatusType can be equal; a plain string with the same text is not.
      If obj IsNot Nothing AndAlso TypeOf obj Is StatusType Then
        Return Me.Equals(DirectCast(obj, StatusType))
      Else
        Return False
      End If
    End Function

#End Region 'Methods

  End Structure 'StatusType

End Namespace
