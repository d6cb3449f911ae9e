Option Strict On
Option Explicit On
Imports DortaTra.Core
Namespace Alarming
''' <summary>
''' A single limit (such as alarm high or warning low) of an alarm trigger.
''' </summary>
''' <remarks></remarks>
Public Class ConfigAlarmTriggerLimit
    Inherits Core.Config

#Region "Properties"
    ''' <summary>
    ''' The limit type is fixed here. Enabled starts False and Value starts at 0.
    ''' </summary>
    Public Sub New(ByVal typeLimit As AlarmLimitType)
        MyBase.new()
        m_typeLimit = typeLimit
    End Sub

    Private m_iAlarmTriggerID As Integer = ConfigAlarmTrigger.InvalidID
    ''' <summary>
    ''' The unique identifier of the alarm trigger
    ''' </summary>
    ''' <value>Integer</value>
    ''' <remarks></remarks>
    Public Property AlarmTriggerID() As Integer
        Get
            Return m_iAlarmTriggerID
        End Get
        Set(ByVal value As Integer)
            ' Unlike the other setters, this one never marks the limit modified. The parent
            ' trigger pushes its ID through it.
            m_iAlarmTriggerID = value
        End Set
    End Property

    Private m_bEnabled As Boolean = False
    ''' <summary>
    ''' Whether the limit is active (true) or inactive (false)
    ''' </summary>
    ''' <value>Boolean</value>
    ''' <remarks></remarks>
    Public Property Enabled() As Boolean
        Get
            Return m_bEnabled
        End Get
        Set(ByVal value As Boolean)
            If m_bEnabled = value Then Return
            m_bEnabled = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_dLimit As Double = 0.0
    ''' <summary>
    ''' The DOUBLE value of the limit.
    ''' </summary>
    ''' <value>Double</value>
    ''' <remarks></remarks>
    Public Property Value() As Double
        Get
            Return m_dLimit
        End Get
        Set(ByVal value As Double)
            ' Exact double equality is used. NaN never equals itself, so setting NaN always marks
            ' the limit modified.
            If m_dLimit = value Then Return
            m_dLimit = value
            MyBase.WasModified = True
        End Set
    End Property

    Private m_typeLimit As AlarmLimitType
    ''' <summary>
    ''' The type of the alarm limit.
    ''' </summary>
    ''' <value>AlarmLimitType</value>
    ''' <returns>AlarmLimitType</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As AlarmLimitType
        Get
            Return m_typeLimit
        End Get
    End Property
#End Region

End Class
End Namespace
