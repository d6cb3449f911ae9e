Option Strict On
Option Explicit On
Option Infer Off


Imports System


Namespace Alarming
    ''' <summary>
    ''' Holds the keys that AlarmLimitType stores and that its Name and AlarmStatus properties
    ''' switch on. A new limit kind needs a constant here and a Case in Name, or reading Name
    ''' throws.
    ''' </summary>
    Public Class AlarmLimitTypeStrings
        ''' <summary>
        ''' A private constructor keeps the class from being created, so only its constants are
        ''' used.
        ''' </summary>
        Private Sub New()
        End Sub  '  New

        Public Const AlarmHigh As String = "AlarmHigh"
        Public Const AlarmLow As String = "AlarmLow"
        Public Const WarningHigh As String = "WarningHigh"
        Public Const WarningLow As String = "WarningLow"
        Public Const NumberOfStatusFlagsX As String = "NumberOfStatusFlagsX"
        Public Const NumberOfSamplesY As String = "NumberOfSamplesY"
    End Class  '  AlarmLimitTypeStrings


    ''' <summary>
    ''' One limit of an alarm trigger (alarm or warning, high or low), or one of the two alarm
    ''' delay counts (X status flags of Y samples), named for messages.
    ''' </summary>
    Public Structure AlarmLimitType
        ''' <summary>
        ''' Nothing in a default AlarmLimitType; then Name throws, AlarmStatus gives None and
        ''' GetHashCode gives 0.
        ''' </summary>
        Private m_sType As String

        ''' <summary>
        ''' Stores the string unchecked, so an unknown key only surfaces when Name or ToString is
        ''' read.
        ''' </summary>
        Public Sub New(sLimitType As String)
            m_sType = sLimitType
        End Sub  '  New

        Public ReadOnly Property TypeString As String
            Get
                Return m_sType
            End Get
        End Property  '  TypeString

        ''' <summary>
        ''' Goes through Name, so an unknown key makes ToString throw as well.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function  '  ToString

        Public ReadOnly Property Name As String
            Get
                Select Case (m_sType)
                Case AlarmLimitTypeStrings.AlarmHigh
                    Return Core.Strings.GraphLineTypeAlarmHigh
                Case AlarmLimitTypeStrings.AlarmLow
                    Return Core.Strings.GraphLineTypeAlarmLow
                Case AlarmLimitTypeStrings.WarningHigh
                    Return Core.Strings.GraphLineTypeWarningHigh
                Case AlarmLimitTypeStrings.WarningLow
                    Return Core.Strings.GraphLineTypeWarningLow
                Case AlarmLimitTypeStrings.NumberOfStatusFlagsX
                    Return Core.Strings.LogAlarmTriggerXStatusFlags
                Case AlarmLimitTypeStrings.NumberOfSamplesY
                    Return Core.Strings.LogAlarmTriggerYSamples
                Case Else
                    ' For the key "Foo" the message reads: AlarmLimitType 'Foo' does not have a
                    ' localized name.
                    Dim sMsg As String = "AlarmLimitType '" & m_sType & "' does not have a localized name."
                    Throw New NotImplementedException(sMsg)
                End Select
            End Get
        End Property  '  Name

        ''' <summary>
        ''' The status a value beyond this limit is in: Alarm for the alarm limits, Warning for the
        ''' warning limits, None for the delay counts.
        ''' </summary>
        Public ReadOnly Property AlarmStatus As AlarmStatus
            Get
                ' Both delay counts and any unknown key reach Case Else, so None does not tell
                ' them apart.
                Select Case (m_sType)
                Case AlarmLimitTypeStrings.AlarmHigh, AlarmLimitTypeStrings.AlarmLow
                    Return AlarmStatuses.Alarm
                Case AlarmLimitTypeStrings.WarningHigh, AlarmLimitTypeStrings.WarningLow
                    Return AlarmStatuses.Warning
                Case Else
                    Return AlarmStatuses.None
                End Select
            End Get
        End Property  '  AlarmStatus

        Public Overloads Function Equals(typeLimit As AlarmLimitType) _
            As Boolean

            ' Compares the stored keys with String.Equals, so two default values with Nothing are
            ' equal.
            Return String.Equals(m_sType, typeLimit.m_sType)
        End Function  '  Equals

        Public Overrides Function Equals(obj As Object) _
            As Boolean

            ' Unboxes only an AlarmLimitType; any other object, or Nothing, is unequal.
            If (obj IsNot Nothing AndAlso TypeOf obj Is AlarmLimitType) Then
                Return Equals(CType(obj, AlarmLimitType))
            Else
                Return False
            End If
        End Function  '  Equals

        Public Overrides Function GetHashCode() As Integer
            ' Keeps hashing consistent with Equals: equal keys give equal codes, and Nothing maps
            ' to 0.
            If (m_sType Is Nothing) Then Return 0
            Return m_sType.GetHashCode()
        End Function  '  GetHashCode
    End Structure  '  AlarmLimitType


    ''' <summary>
    ''' Holds one shared instance of each limit type.
    ''' </summary>
    Public Class AlarmLimitTypes
        Private Sub New()
        End Sub  '  New

        ''' <summary>
        ''' AlarmLimitType is a structure, so each read of these fields returns a copy; comparisons
        ''' must use Equals, which compares keys, not identity.
        ''' </summary>
        Public Shared ReadOnly AlarmHigh As New AlarmLimitType(AlarmLimitTypeStrings.AlarmHigh)
        Public Shared ReadOnly AlarmLow As New AlarmLimitType(AlarmLimitTypeStrings.AlarmLow)
        Public Shared ReadOnly WarningHigh As New AlarmLimitType(AlarmLimitTypeStrings.WarningHigh)
        Public Shared ReadOnly WarningLow As New AlarmLimitType(AlarmLimitTypeStrings.WarningLow)
        Public Shared ReadOnly NumberOfStatusFlagsX As New AlarmLimitType(AlarmLimitTypeStrings.NumberOfStatusFlagsX)
        Public Shared ReadOnly NumberOfSamplesY As New AlarmLimitType(AlarmLimitTypeStrings.NumberOfSamplesY)
    End Class  '  AlarmLimitTypes
End Namespace  '  DortaTra.DataStructures.Alarming
