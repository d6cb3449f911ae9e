' Keeps a list of aggregate-type trigger sources in an ArrayList, at most one per aggregate type,
' and announces changes through events. Add checks for a duplicate type with GetByAggregateType
' before raising AddingItem, inserting and raising AddedItem. Remove and RemoveAt raise
' RemovedItem after the item is gone, and Clear raises only Clearing beforehand. Lookups by ID or
' aggregate type are linear scans, and Sort orders entries by aggregate type name. When the
' backing list is Nothing, each member returns an empty result, Nothing or False instead of
' throwing.
Namespace Alarming

    Public Class ConfigAlarmTriggerSourceAggregateTypeCollection
        Implements ICollection
        Implements ICloneable

        ''' <summary>
        ''' When a list is passed to the constructor it is kept as is, so changes made through
        ''' either reference are seen by both; the field stays Nothing if the constructor got
        ''' Nothing.
        ''' </summary>
        Private m_colConfigs As ArrayList   ' collection of ConfigAlarmTriggerSourceAggregateType


        Public Event AddingItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceAggregateType)
        Public Event AddedItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceAggregateType)
        Public Event RemovedItem As EventHandler(Of EventArgsConfigAlarmTriggerSourceAggregateType)
        Public Event Clearing As EventHandler(Of EventArgs)


        Public Sub New()
            ' The parameterless form starts with its own empty list.
            MyClass.New(New ArrayList())
        End Sub


        Public Sub New(ByVal colConfigs As ArrayList)
            MyBase.New()

            If (colConfigs IsNot Nothing) Then

                m_colConfigs = colConfigs

            End If

        End Sub


        Public Function Clone() As Object Implements ICloneable.Clone

            ' The copy is built through Add, so items are cloned one by one and any item whose
            ' aggregate type is already in the copy is dropped; the copy has none of this object's
            ' event subscribers.
            Dim cfgClone As ConfigAlarmTriggerSourceAggregateTypeCollection = New ConfigAlarmTriggerSourceAggregateTypeCollection()

            If (cfgClone IsNot Nothing) Then

                For Each objItem As Object In Me

                    Dim cfg As ConfigAlarmTriggerSourceAggregateType = CType(objItem, ConfigAlarmTriggerSourceAggregateType)

                    If (cfg IsNot Nothing) Then

                        cfgClone.Add(CType(cfg.Clone(), ConfigAlarmTriggerSourceAggregateType))

                    End If

                Next

            End If

            return cfgClone

        End Function


        Public Function Add(ByVal cfg As ConfigAlarmTriggerSourceAggregateType) As Boolean

            If (m_colConfigs Is Nothing OrElse cfg Is Nothing) Then return False

            ' Duplicate rule: an aggregate type already present makes Add return False without
            ' raising any event, so adding a second source of type None to a list that already
            ' holds one is refused.
            If (GetByAggregateType(cfg.AggregateType) IsNot Nothing) Then return False

            Dim e As EventArgsConfigAlarmTriggerSourceAggregateType = New EventArgsConfigAlarmTriggerSourceAggregateType(cfg)


            ' Subscribers see the item before it is stored and get the same event args object
            ' again in AddedItem.
            RaiseEvent AddingItem(Me, e)


            m_colConfigs.Add(cfg)


            RaiseEvent AddedItem(Me, e)


            return True

        End Function


        Public Function Remove(ByVal cfg As ConfigAlarmTriggerSourceAggregateType) As Boolean

            If (m_colConfigs Is Nothing OrElse cfg Is Nothing) Then return False

            ' Membership here uses ArrayList.Contains, which matches by Equals, unlike Add, which
            ' matches by aggregate type.
            If (Not Contains(cfg)) Then return False

            m_colConfigs.Remove(cfg)

            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTriggerSourceAggregateType(cfg))

            return True

        End Function


        Public Function RemoveAt(ByVal iIndex As Integer) As Boolean

            If (m_colConfigs Is Nothing) Then return False

            ' An index outside 0 to Count-1 returns False rather than throwing.
            If (iIndex < 0 OrElse iIndex >= m_colConfigs.Count) Then return False

            ' Read before removal so RemovedItem can carry the removed item.
            Dim cfg As ConfigAlarmTriggerSourceAggregateType = CType(m_colConfigs.Item(iIndex), ConfigAlarmTriggerSourceAggregateType)

            m_colConfigs.RemoveAt(iIndex)

            RaiseEvent RemovedItem(Me, New EventArgsConfigAlarmTriggerSourceAggregateType(cfg))

            return True

        End Function


        Public Sub Clear()

            If (m_colConfigs IsNot Nothing) Then

                ' Raised before the list is emptied so handlers can still walk the items; no
                ' RemovedItem fires for them.
                RaiseEvent Clearing(Me, EventArgs.Empty)

                m_colConfigs.Clear()

            End If

        End Sub


        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ConfigAlarmTriggerSourceAggregateType

            Get

                If (m_colConfigs Is Nothing) Then return Nothing

                ' Out-of-range indexes give Nothing instead of an exception.
                If (iIndex < 0 OrElse iIndex >= m_colConfigs.Count) Then return Nothing

                return CType(m_colConfigs.Item(iIndex), ConfigAlarmTriggerSourceAggregateType)

            End Get

        End Property


        Public Function GetByID(ByVal iID As Integer) As ConfigAlarmTriggerSourceAggregateType

            If (m_colConfigs IsNot Nothing) Then

                ' Returns the first match; IDs are not checked for uniqueness, and a search for -1
                ' finds the first source whose ID was never set.
                For Each objItem As Object In m_colConfigs

                    Dim cfg As ConfigAlarmTriggerSourceAggregateType = CType(objItem, ConfigAlarmTriggerSourceAggregateType)

                    If (cfg IsNot Nothing) Then

                        If (cfg.ID = iID) Then return cfg

                    End If

                Next

            End If

            return Nothing

        End Function

        Public Function GetByAggregateType(ByVal typeAggregate As DataStructures.DataSets.AggregateFunctionType) As ConfigAlarmTriggerSourceAggregateType

            If (m_colConfigs IsNot Nothing) Then

                For Each objItem As Object In m_colConfigs

                    Dim cfgType As ConfigAlarmTriggerSourceAggregateType = CType(objItem, ConfigAlarmTriggerSourceAggregateType)

                    If (cfgType IsNot Nothing) Then

                        If (cfgType.AggregateType.Equals(typeAggregate)) Then return cfgType

                    End If

                Next

            End If

            return Nothing

        End Function


        Public ReadOnly Property Count() As Integer Implements ICollection.Count

            Get

                If (m_colConfigs Is Nothing) Then return 0

                return m_colConfigs.Count

            End Get

        End Property


        Public Function Contains(ByVal cfg As ConfigAlarmTriggerSourceAggregateType) As Boolean

            If (m_colConfigs Is Nothing OrElse cfg Is Nothing) Then return False

            return m_colConfigs.Contains(cfg)

        End Function


        Public Function IndexOf(ByVal cfg As ConfigAlarmTriggerSourceAggregateType) As Integer

            If (m_colConfigs Is Nothing OrElse cfg Is Nothing) Then return (-1)

            return m_colConfigs.IndexOf(cfg)

        End Function


        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator

            ' An empty enumerator keeps For Each loops, including the one in Clone, working when
            ' there is no backing list.
            If (m_colConfigs Is Nothing) Then return New ArrayList().GetEnumerator()

            return m_colConfigs.GetEnumerator()

        End Function


        Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo

            If (m_colConfigs IsNot Nothing) Then m_colConfigs.CopyTo(array, iArrayIndex)

        End Sub


        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized

            Get

                If (m_colConfigs Is Nothing) Then return Nothing

                return m_colConfigs.IsSynchronized

            End Get

        End Property


        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot

            Get

                If (m_colConfigs Is Nothing) Then return Nothing

                return m_colConfigs.SyncRoot

            End Get

        End Property


        Public Sub Sort()

            If (m_colConfigs IsNot Nothing) Then

                m_colConfigs.Sort(New SortByAggregateType())

            End If

        End Sub


        Private Class SortByAggregateType
            Implements IComparer

            ''' <summary>
            ''' Nothing sorts before any item: two Nothings compare 0, a Nothing x gives -1 and a
            ''' Nothing y gives 1; otherwise the aggregate type names decide through
            ''' String.CompareTo.
            ''' </summary>
            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare

                If (x Is Nothing AndAlso y Is Nothing) Then return 0

                If (y Is Nothing) Then return 1

                If (x Is Nothing) Then return -1

                Dim cfgAggregateType0 As ConfigAlarmTriggerSourceAggregateType = CType(x, ConfigAlarmTriggerSourceAggregateType)
                Dim cfgAggregateType1 As ConfigAlarmTriggerSourceAggregateType = CType(y, ConfigAlarmTriggerSourceAggregateType)

                return cfgAggregateType0.AggregateType.Name.CompareTo(cfgAggregateType1.AggregateType.Name)

            End Function

        End Class

    End Class

End Namespace
