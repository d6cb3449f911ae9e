' Wraps an alarm status ID in a comparable value type that gives a localized name, display colors,
' and equality or ordering with an option to ignore the fault flag. Each fault status is handled
' as its plain counterpart shifted by 40. The two-argument constructor moves an ID between the
' plain and fault ranges. The ignore-fault Equals and CompareTo reuse that constructor to bring
' both sides into the plain range before comparing. Colors come from shared fields filled from
' StateTypes, and AlarmStatuses exposes one ready-made instance per named status.
Option Strict On
Option Explicit On
Option Infer Off

Imports System
Imports System.Runtime.CompilerServices
Imports DortaTra.DataStructures.Statuses


Namespace Alarming
    <Serializable()>
    Public Structure AlarmStatus
        Implements IComparable

#Region " Construction and Destruction "

        ''' <summary>
        ''' This is the only instance state. Every property, equality test, hash and comparison is
        ''' derived from this one ID, so two instances holding the same ID are interchangeable.
        ''' </summary>
        Private m_iAlarmStatusID As AlarmStatusID

        Public Sub New(iAlarmStatusID As Integer)
            Me.New(CType(iAlarmStatusID, AlarmStatusID))
        End Sub  '  New


        Public Sub New(byAlarmStatusID As Byte)
            Dim iID As Integer

            iID = byAlarmStatusID
            ' Reads the byte as a signed 8-bit value so negative IDs survive a round trip through
            ' a byte. For example, 200 becomes 200 - 256 = -56 and 255 becomes -1, while 0 through
            ' 127 pass through unchanged.
            If (iID > 127) Then
                iID -= 256
            End If  '  iID > 127

            m_iAlarmStatusID = CType(iID, AlarmStatusID)
        End Sub  '  New


        Public Sub New(iAlarmStatusID As AlarmStatusID)
            m_iAlarmStatusID = iAlarmStatusID
        End Sub  '  New


        ''' <summary>
        ''' Adds 40 when bFault is True and the ID is at or below Alarm, and subtracts 40 when
        ''' bFault is False and the ID is at or above FaultNone. IDs already in the requested range,
        ''' or lying between Alarm and FaultNone, are stored as given.
        ''' </summary>
        Public Sub New(iAlarmStatusID As AlarmStatusID,
            bFault As Boolean)

            If (bFault AndAlso (iAlarmStatusID <= AlarmStatusID.Alarm)) Then
                iAlarmStatusID = CType(CInt(iAlarmStatusID) + 40, AlarmStatusID)
            ElseIf (Not bFault AndAlso (iAlarmStatusID >= AlarmStatusID.FaultNone)) Then
                iAlarmStatusID = CType(CInt(iAlarmStatusID) - 40, AlarmStatusID)
            End If

            m_iAlarmStatusID = iAlarmStatusID
        End Sub  '  New

#End Region  '  Construction and Destruction

#Region " Public Properties "

        Public ReadOnly Property ID As AlarmStatusID
            Get
                Return m_iAlarmStatusID
            End Get
        End Property  '  ID


        Public Function ToInteger() As Integer
            Return CType(m_iAlarmStatusID, Integer)
        End Function  '  ToInteger


        ''' <summary>
        ''' Any ID at or above FaultNone counts as a fault, including values that no enum member
        ''' names.
        ''' </summary>
        Public Function InFault() As Boolean
            Return (m_iAlarmStatusID >= AlarmStatusID.FaultNone)
        End Function  '  InFault


        Public ReadOnly Property Name As String
            Get
                Select Case (m_iAlarmStatusID)
                Case AlarmStatusID.Unknown
                    Return Core.Strings.AlarmStatusUnknown
                Case AlarmStatusID.None
                    Return Core.Strings.AlarmStatusNone
                Case AlarmStatusID.Warning
                    Return Core.Strings.AlarmStatusWarning
                Case AlarmStatusID.Normal
                    Return Core.Strings.AlarmStatusNormal
                Case AlarmStatusID.Alarm
                    Return Core.Strings.AlarmStatusAlarm
                Case AlarmStatusID.FaultAlarm
                    Return Core.Strings.AlarmStatusFaultAlarm
                Case AlarmStatusID.FaultWarning
                    Return Core.Strings.AlarmStatusFaultWarning
                Case AlarmStatusID.FaultNormal
                    Return Core.Strings.AlarmStatusFaultNormal
                Case AlarmStatusID.FaultNone
                    Return Core.Strings.AlarmStatusFaultNone
                ' IDs outside the named statuses, such as an arbitrary value passed through the
                ' Integer or Byte constructor, make Name and therefore ToString throw instead of
                ' returning a placeholder.
                Case Else
                    Throw New NotImplementedException("Name has not been defined for AlarmStatus type " & _
                        System.Enum.GetName(m_iAlarmStatusID.GetType(), m_iAlarmStatusID))
                End Select
            End Get
        End Property  '  Name


        Public Overrides Function ToString() As String
            Return Name
        End Function  '  ToString


        ''' <summary>
        ''' These shared color sets are read from StateTypes once, when the type is first
        ''' initialized. None maps to the empty color set.
        ''' </summary>
        Private Shared s_colorsUnknown As StatusColors = StateTypes.Shutdown.StatusColors
        Private Shared s_colorsNone As StatusColors = StatusColors.Empty
        Private Shared s_colorsNormal As StatusColors = StateTypes.Normal.StatusColors
        Private Shared s_colorsWarning As StatusColors = StateTypes.Warning.StatusColors
        Private Shared s_colorsAlarm As StatusColors = StateTypes.Alarm.StatusColors


        Private Shared s_colorsFaultNone As StatusColors = StateTypes.Fault.StatusColors
        ''' <summary>
        ''' All four fault states share the Fault colors. These initializers must stay below
        ''' s_colorsFaultNone, because shared fields are initialized in declaration order and would
        ''' otherwise copy a value that has not been assigned yet.
        ''' </summary>
        Private Shared s_colorsFaultNormal As StatusColors = s_colorsFaultNone
        Private Shared s_colorsFaultWarning As StatusColors = s_colorsFaultNone
        Private Shared s_colorsFaultAlarm As StatusColors = s_colorsFaultNone


        Public ReadOnly Property Colors As StatusColors
            Get
                Select Case (m_iAlarmStatusID)
                Case AlarmStatusID.Unknown
                    Return s_colorsUnknown
                Case AlarmStatusID.None
                    Return s_colorsNone
                Case AlarmStatusID.Warning
                    Return s_colorsWarning
                Case AlarmStatusID.Normal
                    Return s_colorsNormal
                Case AlarmStatusID.Alarm
                    Return s_colorsAlarm
                Case AlarmStatusID.FaultAlarm
                    Return s_colorsFaultAlarm
                Case AlarmStatusID.FaultWarning
                    Return s_colorsFaultWarning
                Case AlarmStatusID.FaultNormal
                    Return s_colorsFaultNormal
                Case AlarmStatusID.FaultNone
                    Return s_colorsFaultNone
                ' Unlike Name, an unnamed ID does not throw here; it falls back to the empty color
                ' set used for None.
                Case Else
                    Return s_colorsNone
                End Select
            End Get
        End Property  '  Colors

#End Region  '  Public Properties

#Region " Comparison "

        ''' <summary>
        ''' Using the ID itself as the hash keeps it consistent with the one-argument Equals, which
        ''' also compares only the ID.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return CInt(m_iAlarmStatusID)
        End Function  '  GetHashCode


        Public Overloads Function Equals(statusAlarm As AlarmStatus) _
            As Boolean

            Return (m_iAlarmStatusID = statusAlarm.ID)
        End Function  '  Equals


        Public Overloads Function Equals(statusAlarm As AlarmStatus,
            bIgnoreFault As Boolean) _
            As Boolean

            Dim stat1 As AlarmStatusID
            Dim stat2 As AlarmStatusID

            ' Passes both sides through the two-argument constructor with False, so with
            ' bIgnoreFault True a fault status and the plain status 40 below it compare equal.
            ' With False, the two differ.
            If (bIgnoreFault) Then
                stat1 = New AlarmStatus(m_iAlarmStatusID, False).m_iAlarmStatusID
                stat2 = New AlarmStatus(statusAlarm.m_iAlarmStatusID, False).m_iAlarmStatusID
            Else
                stat1 = m_iAlarmStatusID
                stat2 = statusAlarm.m_iAlarmStatusID
            End If

            Return (stat1 = stat2)
        End Function  '  Equals


        Public Overrides Function Equals(obj As Object) _
            As Boolean

            ' Any argument that is not an AlarmStatus returns False, including Nothing and a boxed
            ' AlarmStatusID.
            If (obj IsNot Nothing AndAlso TypeOf obj Is AlarmStatus) Then
                Return Equals(CType(obj, AlarmStatus))
            Else
                Return False
            End If
        End Function  '  Equals


        Public Function NotEquals(statusAlarm As AlarmStatus) _
            As Boolean

            Return Not Equals(statusAlarm)
        End Function  '  NotEquals


        Public Function NotEquals(statusAlarm As AlarmStatus,
            bIgnoreFault As Boolean) _
            As Boolean

            Return Not Equals(statusAlarm, bIgnoreFault)
        End Function  '  NotEquals


        ''' <summary>
        ''' Orders by the numeric value of the IDs, so lower IDs sort first. IComparable.CompareTo
        ''' forwards to this overload.
        ''' </summary>
        Public Function CompareTo(statusAlarm As AlarmStatus) _
            As Integer

            Return m_iAlarmStatusID.CompareTo(statusAlarm.m_iAlarmStatusID)
        End Function  '  CompareTo


        Public Function CompareTo(statusAlarm As AlarmStatus,
            bIgnoreFault As Boolean) _
            As Integer

            Dim stat1 As AlarmStatusID
            Dim stat2 As AlarmStatusID

            ' Uses the same normalization as the ignore-fault Equals, so a fault status sorts
            ' level with its plain counterpart instead of in the fault range.
            If (bIgnoreFault) Then
                stat1 = New AlarmStatus(m_iAlarmStatusID, False).m_iAlarmStatusID
                stat2 = New AlarmStatus(statusAlarm.m_iAlarmStatusID, False).m_iAlarmStatusID
            Else
                stat1 = m_iAlarmStatusID
                stat2 = statusAlarm.m_iAlarmStatusID
            End If  '  bIgnoreFault

            Return stat1.CompareTo(stat2)
        End Function  '  CompareTo


        Public Function CompareTo(obj As Object) _
            As Integer _
            Implements IComparable.CompareTo

            ' Nothing and objects of other types return 1, which places this instance after them
            ' when sorting through IComparable.
            If (obj Is Nothing) Then
                Return 1
            ElseIf (TypeOf obj IsNot AlarmStatus) Then
                Return 1
            Else
                Return CompareTo(CType(obj, AlarmStatus))
            End If
        End Function  '  CompareTo

#End Region  '  Comparison

    End Structure  '  AlarmStatus


    ''' <summary>
    ''' Holds one predefined instance per named status. The private constructor prevents instances,
    ''' so the class is used only through its shared fields.
    ''' </summary>
    Public Class AlarmStatuses

        Private Sub New()
        End Sub  '  New


        Public Shared ReadOnly Unknown As New AlarmStatus(AlarmStatusID.Unknown)
        Public Shared ReadOnly None As New AlarmStatus(AlarmStatusID.None)


        Public Shared ReadOnly Normal As New AlarmStatus(AlarmStatusID.Normal)
        Public Shared ReadOnly Warning As New AlarmStatus(AlarmStatusID.Warning)
        Public Shared ReadOnly Alarm As New AlarmStatus(AlarmStatusID.Alarm)

        Public Shared ReadOnly FaultNone As New AlarmStatus(AlarmStatusID.FaultNone)
        Public Shared ReadOnly FaultNormal As New AlarmStatus(AlarmStatusID.FaultNormal)
        Public Shared ReadOnly FaultWarning As New AlarmStatus(AlarmStatusID.FaultWarning)
        Public Shared ReadOnly FaultAlarm As New AlarmStatus(AlarmStatusID.FaultAlarm)

    End Class  '  AlarmStatuses

End Namespace  '  DortaTra.DataStructures.Alarming
