' Holds the four limit settings of one alarm trigger (alarm high, alarm low, warning high, warning
' low) in a fixed four-slot array and exposes them as a non-generic collection. Lookups go through
' the default Item property, which scans the slots for a limit whose Type matches. Contains and
' Clone are built on that lookup. Errors during construction and cloning are logged and swallowed
' rather than raised.
Imports DortaTra.DataStructures.DataSets


Namespace Alarming

    Public Class ConfigAlarmTriggerLimitCollection
        Implements ICollection
        Implements ICloneable

        ''' <summary>
        ''' Once the constructor runs there are four slots, and a slot holds Nothing when the caller
        ''' passed Nothing for that limit.
        ''' </summary>
        Private m_arrConfigs() As ConfigAlarmTriggerLimit


        Public Sub New(ByVal cfgLimitAlarmHigh As ConfigAlarmTriggerLimit,
                       ByVal cfgLimitAlarmLow As ConfigAlarmTriggerLimit,
                       ByVal cfgLimitWarningHigh As ConfigAlarmTriggerLimit,
                       ByVal cfgLimitWarningLow As ConfigAlarmTriggerLimit)

            Try

                ' ReDim with upper bound 3 gives indices 0 to 3. The slot order is fixed here, but
                ' lookups match on each limit's Type, so the order only matters to enumeration and
                ' CopyTo.
                ReDim m_arrConfigs(3)
                m_arrConfigs(0) = cfgLimitAlarmHigh
                m_arrConfigs(1) = cfgLimitAlarmLow
                m_arrConfigs(2) = cfgLimitWarningHigh
                m_arrConfigs(3) = cfgLimitWarningLow


            Catch ex As Exception

                Logging.DiagnosticServices.Log(ex)

            End Try

        End Sub


        Public Function Clone() As Object Implements ICloneable.Clone

            Dim cfgClone As ConfigAlarmTriggerLimitCollection = Nothing

            Try

                ' Each limit is cloned separately, so the copy shares no limit objects with this
                ' collection. If a lookup returns Nothing, calling Clone on it throws, the
                ' exception is logged and Nothing is returned.
                cfgClone = New ConfigAlarmTriggerLimitCollection(CType(Me.Item(AlarmLimitTypes.AlarmHigh).Clone(), ConfigAlarmTriggerLimit),
                                                                 CType(Me.Item(AlarmLimitTypes.AlarmLow).Clone(), ConfigAlarmTriggerLimit),
                                                                 CType(Me.Item(AlarmLimitTypes.WarningHigh).Clone(), ConfigAlarmTriggerLimit),
                                                                 CType(Me.Item(AlarmLimitTypes.WarningLow).Clone(), ConfigAlarmTriggerLimit))

            Catch ex As Exception

                Logging.DiagnosticServices.Log(ex)

            End Try

            Return cfgClone

        End Function


        Default Public ReadOnly Property Item(ByVal typeLimit As AlarmLimitType) As ConfigAlarmTriggerLimit

            Get

                If (m_arrConfigs IsNot Nothing) Then

                    Dim cfgLimit As ConfigAlarmTriggerLimit

                    ' A linear scan returns the first slot whose Type equals the requested one, so
                    ' if two slots carry the same Type, the later one can never be reached through
                    ' this property.
                    For Each cfgLimit In m_arrConfigs

                        If (cfgLimit IsNot Nothing) Then

                            If (cfgLimit.Type.Equals(typeLimit)) Then return cfgLimit

                        End If

                    Next

                End If

                return Nothing

            End Get

        End Property


        Public ReadOnly Property Count() As Integer Implements ICollection.Count

            Get

                If (m_arrConfigs Is Nothing) Then return 0

                ' This counts slots, not present limits: after construction it is 4 even when some
                ' slots are Nothing, while Contains is False for those types.
                return m_arrConfigs.GetLength(0)

            End Get

        End Property


        Public Function Contains(ByVal typeLimit As AlarmLimitType) As Boolean

            return (Item(typeLimit) IsNot Nothing)

        End Function


        Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator

            If (m_arrConfigs Is Nothing) Then return Nothing

            return m_arrConfigs.GetEnumerator()

        End Function


        Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo

            If (m_arrConfigs IsNot Nothing) Then m_arrConfigs.CopyTo(array, iArrayIndex)

        End Sub


        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized

            Get

                If (m_arrConfigs Is Nothing) Then return Nothing

                return m_arrConfigs.IsSynchronized

            End Get

        End Property


        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot

            Get

                If (m_arrConfigs Is Nothing) Then return Nothing

                return m_arrConfigs.SyncRoot

            End Get

        End Property

    End Class

End Namespace
