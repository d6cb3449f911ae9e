' Alarm trigger source keyed by a data type: it reports its kind as "DataType", gives the data
' type's TypeString as the first parameter and an empty second parameter.
Imports DortaTra.DataStructures.DataSets


Namespace Alarming

    Public Class ConfigAlarmTriggerSourceDataType
        Inherits ConfigAlarmTriggerSource

        Public Const DataSourceTypeShared As String = "DataType"

        Private m_typeData As DataType


        Public Sub New()
            ' Parameterless construction starts from DataTypes.None.
            MyClass.New(DataTypes.None)
        End Sub


        Public Sub New(ByVal typeData As DataType)

            ' The field is set directly, not through the property, so construction does not mark
            ' the object modified.
            m_typeData = typeData

        End Sub

        Public Property DataType() As DataType

            Get

                return m_typeData

            End Get
            Set

                ' Only a value that differs by Equals is stored and flagged through WasModified,
                ' so reassigning the same data type changes nothing.
                If (Not m_typeData.Equals(value)) Then

                    m_typeData = value

                    Me.WasModified = true

                End If

            End Set

        End Property

        Public Overrides ReadOnly Property DataSourceType() As String

            Get

                return ConfigAlarmTriggerSourceDataType.DataSourceTypeShared

            End Get

        End Property

        Public Overrides Function GetParam1() As String

            return Me.DataType.TypeString

        End Function

        Public Overrides Function GetParam2() As String

            return System.String.Empty

        End Function

    End Class

End Namespace
