' Abstract base for the objects that feed an alarm trigger: it stores the source's own ID and the
' owning trigger's ID, both -1 until assigned, and leaves the source kind and its two string
' parameters to subclasses.
Imports DortaTra.Core


Namespace Alarming

    Public MustInherit Class ConfigAlarmTriggerSource
        Inherits Config

        Protected m_iID As Integer = -1
        Protected m_iAlarmTriggerID As Integer = -1


        Public MustOverride ReadOnly Property DataSourceType() As String
        Public MustOverride Function GetParam1() As String
        Public MustOverride Function GetParam2() As String


        Public Property ID() As Integer

            Get

                return m_iID

            End Get
            Set

                ' Only a real change sets WasModified, here and in AlarmTriggerID, so assigning
                ' the current value leaves the object unmodified.
                If (m_iID <> value) Then

                    m_iID = value

                    Me.WasModified = true

                End If

            End Set

        End Property


        Public Property AlarmTriggerID() As Integer

            Get

                return m_iAlarmTriggerID

            End Get
            Set

                If (m_iAlarmTriggerID <> value) Then

                    m_iAlarmTriggerID = value

                    Me.WasModified = true

                End If

            End Set

        End Property

    End Class

End Namespace
