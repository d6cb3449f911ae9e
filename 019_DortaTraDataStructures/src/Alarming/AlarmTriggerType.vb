' Represents alarm trigger kinds as a value type wrapping a string key, with the recognized keys
' held as constants in AlarmTriggerTypeStrings. Name and PluralName map a key to localized text
' from Core.Strings and throw for any other key. Equality compares the keys. AlarmTriggerTypes
' provides the predefined instances and, on first request, gathers them by reflection into a
' cached read-only collection.
Option Strict On
Option Explicit On
Option Infer Off


Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Reflection


Namespace Alarming
    Public Class AlarmTriggerTypeStrings
        Private Sub New()
        End Sub  '  New

        Public Const DataLimits As String = "DataLimits"
        Public Const GroupStatus As String = "GroupStatus"
    End Class  '  AlarmTriggerTypeStrings


    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1036:OverrideMethodsOnComparableTypes")>
    Public Structure AlarmTriggerType
        ''' <summary>
        ''' This is Nothing in a default-constructed structure. Such a value matches no case in Name
        ''' or PluralName, so both properties throw for it.
        ''' </summary>
        Private m_sType As String
        ''' <summary>
        ''' The string is stored as given, without validation. An unrecognized key fails only later,
        ''' when a localized name is requested.
        ''' </summary>
        Public Sub New(sTriggerType As String)
            m_sType = sTriggerType
        End Sub  '  New

        Public ReadOnly Property TypeString As String
            Get
                Return m_sType
            End Get
        End Property  '  TypeString

        Public Overrides Function ToString() As String
            Return Name
        End Function  '  ToString

        Public ReadOnly Property Name As String
            Get
                ' A new key needs a case both here and in PluralName; otherwise asking for its
                ' display text throws NotImplementedException.
                Select Case (m_sType)
                Case AlarmTriggerTypeStrings.DataLimits
                    Return Core.Strings.AlarmTrigger
                Case AlarmTriggerTypeStrings.GroupStatus
                    Return Core.Strings.AlarmGroup
                Case Else
                    Dim sMsg As String = "AlarmTriggerType '" & m_sType & "' does not have a localized name."
                    Throw New NotImplementedException(sMsg)
                End Select
            End Get
        End Property  '  Name


        Public ReadOnly Property PluralName As String
            Get
                Select Case (m_sType)
                Case AlarmTriggerTypeStrings.DataLimits
                    Return Core.Strings.AlarmTriggers
                Case AlarmTriggerTypeStrings.GroupStatus
                    Return Core.Strings.AlarmGroups
                Case Else
                    Dim sMsg As String = "AlarmTriggerType '" & m_sType & "' does not have a localized plural name."
                    Throw New NotImplementedException(sMsg)
                End Select
            End Get
        End Property  '  PluralName

        Public Overloads Function Equals(typeTrigger As AlarmTriggerType) _
            As Boolean

            ' The shared String.Equals compares ordinally, and two default instances with Nothing
            ' keys compare equal.
            Return String.Equals(m_sType, typeTrigger.m_sType)
        End Function  '  Equals

        Public Overrides Function Equals(obj As Object) _
            As Boolean

            ' Only a boxed AlarmTriggerType can be equal. A plain string holding the same key
            ' returns False.
            If (obj IsNot Nothing AndAlso TypeOf obj Is AlarmTriggerType) Then
                Return Equals(CType(obj, AlarmTriggerType))
            Else
                Return False
            End If
        End Function  '  Equals
    End Structure  '  AlarmTriggerType


    Public Class AlarmTriggerTypes
        Private Sub New()
        End Sub  '  New


        Public Shared ReadOnly DataLimits As New AlarmTriggerType(AlarmTriggerTypeStrings.DataLimits)
        Public Shared ReadOnly GroupStatus As New AlarmTriggerType(AlarmTriggerTypeStrings.GroupStatus)


        ''' <summary>
        ''' Stays Nothing until the first read of Collection, which fills it once and returns the
        ''' same instance afterwards.
        ''' </summary>
        Private Shared s_collTypes As ReadOnlyCollection(Of AlarmTriggerType)
        Public Shared ReadOnly Property Collection As IEnumerable(Of AlarmTriggerType)
            Get
                If (s_collTypes Is Nothing) Then
                    ' Create a new list...
                    Dim listTypes As New List(Of AlarmTriggerType)

                    ' Find all Public FieldInfos...
                    Dim fiCurrent As FieldInfo
                    ' GetFields with no arguments returns only public fields, both instance and
                    ' shared, and reflection does not promise declaration order, so do not rely on
                    ' the collection's order. A new public shared AlarmTriggerType field added to
                    ' this class is picked up automatically.
                    For Each fiCurrent In GetType(AlarmTriggerTypes).GetFields()
                        ' Fields of other types are skipped. GetValue(Nothing) further down works
                        ' because the matching fields declared here are shared.
                        If (fiCurrent Is Nothing) OrElse _
                            (Not fiCurrent.FieldType.Equals(GetType(AlarmTriggerType))) OrElse _
                            (Not fiCurrent.IsPublic) Then

                            Continue For
                        Else
                            ' This FieldInfo is a public field of an AlarmTriggerType.

                            ' Add this AlarmTriggerType to the list...
                            listTypes.Add(CType(fiCurrent.GetValue(Nothing), AlarmTriggerType))
                        End If  '  (fiCurrent Is Nothing) OrElse ...
                    Next  '  fiCurrent

                    ' Publish this list as a Collection...
                    s_collTypes = New ReadOnlyCollection(Of AlarmTriggerType)(listTypes)
                End If  '  s_collTypes Is Nothing

                Return s_collTypes
            End Get
        End Property  '  Collection

    End Class  '  AlarmTriggerTypes
End Namespace  '  DortaTra.DataStructures.Alarming
