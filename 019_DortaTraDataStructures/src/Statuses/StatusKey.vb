' Builds an immutable key from a status type, two text parameters and a state type, so status
' objects can be identified and compared. The constructor normalizes the parameters and
' precomputes a hash, which Equals checks first. ToString joins the four parts with a separator
' and TryParse splits them back, so the two round-trip as long as no part contains the separator.
Imports DortaTra.Core

Namespace Statuses
  ''' <summary>
  ''' Identify the namespace which defines the status.
  ''' </summary>
  ''' <remarks>
  ''' This object is immutable after initialization.
  ''' </remarks>
  Public Class StatusKey

#Region " Constants "

    ''' <summary>
    ''' A part containing this character splits into more than four pieces, so TryParse rejects it.
    ''' </summary>
    Public Const StringKeyParameterSeparator As Char = ";"c

#End Region 'Constants

#Region " Fields "

    Private m_typeStatus As StatusType
    Private m_sStatusParam1 As String
    Private m_sStatusParam2 As String
    Private m_typeState As StateType

    ''' <summary>
    ''' Set once in the constructor, the only place the fields change, so it stays valid.
    ''' </summary>
    Private m_iHashCode As Integer

#End Region 'Fields

#Region " Constructors & Initializers "

    ''' <summary>
    ''' Initialize a new instance with the parameters.
    ''' </summary>
    Public Sub New(ByVal typeStatus As StatusType, ByVal sStatusParam1 As String, ByVal sStatusParam2 As String, ByVal typeState As StateType)
      ' Null becomes empty, so null and empty keys compare equal and Trim cannot fail.
      If IsNothing(sStatusParam1) Then
        sStatusParam1 = String.Empty
      End If
      If IsNothing(sStatusParam2) Then
        sStatusParam2 = String.Empty
      End If
      m_typeStatus = typeStatus
      m_sStatusParam1 = sStatusParam1.Trim
      m_sStatusParam2 = sStatusParam2.Trim
      m_typeState = typeState
      ' XOR ignores order, so swapping param1 and param2 gives the same hash; Equals still tells
      ' them apart.
      m_iHashCode = m_typeStatus.GetHashCode Xor m_sStatusParam1.GetHashCode Xor m_sStatusParam2.GetHashCode Xor m_typeState.GetHashCode
    End Sub

#End Region 'Constructors & Initializers

#Region " Properties "

    Public ReadOnly Property StatusType() As StatusType
      Get
        Return m_typeStatus
      End Get
    End Property

    Public ReadOnly Property StatusParam1() As String
      Get
        Return m_sStatusParam1
      End Get
    End Property

    Public ReadOnly Property StatusParam2() As String
      Get
        Return m_sStatusParam2
      End Get
    End Property

    Public ReadOnly Property StateType() As StateType
      Get
        Return m_typeState
      End Get
    End Property

#End Region 'Properties

#Region " Methods "

    Public Overrides Function GetHashCode() As Integer
      Return m_iHashCode
    End Function

    ''' <summary>
    ''' Return the string representation of this object.
    ''' </summary>
    Public Overrides Function ToString() As String
      ' System, 3, 0, Alarm gives "System;3;0;Alarm"; TypeString keeps localized names out.
      Return String.Concat(m_typeStatus.TypeString, StringKeyParameterSeparator, m_sStatusParam1, StringKeyParameterSeparator, m_sStatusParam2, StringKeyParameterSeparator, m_typeState.TypeString)
    End Function

    Public Overloads Function Equals(ByVal key As StatusKey) As Boolean
      If key Is Nothing Then
        Return False
      ElseIf m_iHashCode <> key.m_iHashCode Then
        Return False
      Else
        ' Ordinal comparison: keys differing only in letter case are distinct.
        Return m_typeStatus.Equals(key.m_typeStatus) AndAlso _
         m_sStatusParam1.Equals(key.m_sStatusParam1, StringComparison.Ordinal) AndAlso _
         m_sStatusParam2.Equals(key.m_sStatusParam2, StringComparison.Ordinal) AndAlso _
         m_typeState.Equals(key.m_typeState)
      End If
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Nothing Then
        Return False
      ElseIf TypeOf obj Is StatusKey Then
        Return Equals(DirectCast(obj, StatusKey))
      Else
        Return False
      End If
    End Function

    ''' <summary>
    ''' Attempt to parse the string into the specified status key object.
    ''' Returns true if success; false otherwise.
    ''' </summary>
    Public Overloads Shared Function TryParse(ByVal s As String, ByRef result As StatusKey) As Boolean
      If s Is Nothing Then
        Return False
      End If

      Dim sKeyParameters() As String = s.Split(StringKeyParameterSeparator)
      ' "A;B;C" and "A;B;C;D;E" fail, leaving result unchanged.
      If sKeyParameters.Length <> 4 Then
        Return False
      End If

      ' The constructors trim every part, so " System ;1;2;Alarm" equals "System;1;2;Alarm".
      result = New StatusKey(New StatusType(sKeyParameters(0)), sKeyParameters(1), sKeyParameters(2), New StateType(sKeyParameters(3)))
      Return True
    End Function

#End Region 'Methods

  End Class 'StatusKey
End Namespace
