Imports System

Namespace Alarming
    ''' <summary>
    ''' Alarm trigger source that points at one location, identified by LocationID.
    ''' </summary>
    Public Class ConfigAlarmTriggerSourceLocation
        Inherits ConfigAlarmTriggerSource
        'Constants (Private and Public)
        Public Const DataSourceTypeShared As String = "Location"

        'Types and Event 
        '       Member Variables (private and Protected)
        Private m_iLocationID As Integer

        'Properties (Public, then Protected / Friend, and Private last)
        Public Property LocationID As Integer
            Get
                Return Me.m_iLocationID
            End Get
            Set(ByVal value As Integer)
                ' WasModified is set only when the value actually changes. Assigning the same ID
                ' leaves it as it is.
                If (Me.m_iLocationID <> value) Then
                    Me.m_iLocationID = value
                    Me.WasModified = True
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property DataSourceType As String
            Get
                Return DataSourceTypeShared
            End Get
        End Property

        '       Public Functions 
        Public Sub New()
            ' The default constructor uses location 1.
            Me.New(1)
        End Sub

        Public Sub New(ByVal iLocationID As Integer)
            ' The ID is set through the field, so construction does not set WasModified.
            Me.m_iLocationID = iLocationID
        End Sub

        ''' <summary>
        ''' Returns param 1 for Trigger source.
        ''' </summary>
        Public Overrides Function GetParam1() As String
            ' For example, location 42 gives "42".
            Return Me.LocationID.ToString()
        End Function


        ''' <summary>
        ''' Returns param 2 for Trigger source.
        ''' </summary>
        Public Overrides Function GetParam2() As String
            ' A location needs only one parameter, so the second is always empty.
            Return String.Empty
        End Function

    End Class
End Namespace
