' Alarm trigger source keyed by an aggregate function type; it reports its kind as
' "AggregateType", passes the aggregate type's TypeString as the first parameter and leaves the
' second empty.
Imports DortaTra.DataStructures.DataSets


Namespace Alarming

    Public Class ConfigAlarmTriggerSourceAggregateType
        Inherits ConfigAlarmTriggerSource

        Public Const DataSourceTypeShared As String = "AggregateType"

        Private m_typeAggregate As AggregateFunctionType


        Public Sub New()
            ' Defaults to AggregateFunctionTypes.None when no type is given.
            MyClass.New(AggregateFunctionTypes.None)
        End Sub


        Public Sub New(ByVal typeAggregate As AggregateFunctionType)

            ' The field is written directly rather than through the property, so a freshly built
            ' object is not flagged by WasModified.
            m_typeAggregate = typeAggregate

        End Sub

        Public Property AggregateType() As AggregateFunctionType

            Get

                return m_typeAggregate

            End Get
            Set

                ' Equals decides whether the value changed; an unchanged assignment keeps
                ' WasModified as it was.
                If (Not m_typeAggregate.Equals(value)) Then

                    m_typeAggregate = value

                    Me.WasModified = true

                End If

            End Set

        End Property

        Public Overrides ReadOnly Property DataSourceType() As String

            Get

                return ConfigAlarmTriggerSourceAggregateType.DataSourceTypeShared

            End Get

        End Property

        Public Overrides Function GetParam1() As String

            return Me.AggregateType.TypeString

        End Function

        Public Overrides Function GetParam2() As String

            return System.String.Empty

        End Function

    End Class

End Namespace
