' Keeps an ordered list of distinct ViewLink objects in an ArrayList and raises events whenever
' items enter or leave. Because ArrayList lookups call ViewLink.Equals, "distinct" and "found"
' mean same view ID and same arguments, not same instance; names and parents do not matter.
' Lookups return Nothing rather than throwing when nothing matches, and the ICollection members
' pass straight through to the list.
Namespace Viewing

    Public Class ViewLinkCollection
        Implements System.Collections.ICollection

        Private m_colItems As ArrayList

        Public Sub New()
            ' 64 is only the starting capacity; the list grows past it.
            m_colItems = New ArrayList(64)
        End Sub

        Public Function Add(lnkView As ViewLink) As Boolean
            If (m_colItems Is Nothing OrElse lnkView Is Nothing) Then
                Return False
            End If

            ' A link equal to one already stored is rejected and no event fires, even if its name
            ' differs.
            If (Me.Contains(lnkView)) Then
                Return False
            Else
                m_colItems.Add(lnkView)
                RaiseEvent AddedItem(Me, New EventArgsViewLink(lnkView))
                Return True
            End If
        End Function

        Public Function Remove(lnkView As ViewLink) As Boolean
            If (Me.Contains(lnkView) = False) Then
                Return False
            End If

            ' Swaps the caller's probe for the stored instance so that RemovedItem reports the
            ' object that was actually in the list.
            lnkView = Me.GetByLink(lnkView)
            m_colItems.Remove(lnkView)
            RaiseEvent RemovedItem(Me, New EventArgsViewLink(lnkView))
            Return True
        End Function

        Public Function RemoveAll(sViewID As String) As Boolean
            If (m_colItems Is Nothing OrElse sViewID Is Nothing) Then
                Return False
            End If
            If (sViewID.Length <= 0) Then
                Return False
            End If

            Dim fFiredEvent As Boolean = False

            Dim lnkView As ViewLink
            ' Walks backwards so RemoveAt does not shift items not yet visited. Matching is on
            ' ViewID alone, so every argument variant of the view goes: with A{1}, B, A{2} and
            ' "A", indexes 2 then 0 are removed, two events fire and the result is True.
            For iIndex As Int32 = m_colItems.Count - 1 To 0 Step -1
                lnkView = DirectCast(m_colItems(iIndex), ViewLink)

                If (lnkView IsNot Nothing AndAlso sViewID.Equals(lnkView.ViewID)) Then
                    m_colItems.RemoveAt(iIndex)
                    fFiredEvent = True
                    RaiseEvent RemovedItem(Me, New EventArgsViewLink(lnkView))
                End If
            Next

            Return fFiredEvent
        End Function

        Public Event AddedItem As EventHandler(Of EventArgsViewLink)
        Public Event RemovedItem As EventHandler(Of EventArgsViewLink)

        ''' <summary>
        ''' Out-of-range indexes, including -1, yield Nothing; GetByLink depends on this to report a
        ''' missing link.
        ''' </summary>
        Default Public ReadOnly Property Item(iIndex As Int32) As ViewLink
            Get
                If (m_colItems Is Nothing) Then
                    Return Nothing
                End If
                If (iIndex < 0 OrElse iIndex >= m_colItems.Count) Then
                    Return Nothing
                End If
                Return DirectCast(m_colItems(iIndex), ViewLink)
            End Get
        End Property

        Public Function IndexOf(lnkView As ViewLink) As Int32
            If (m_colItems Is Nothing) Then
                Return -1
            End If
            Return m_colItems.IndexOf(lnkView)
        End Function

        Public ReadOnly Property GetByLink(lnkView As ViewLink) As ViewLink
            Get
                Return Me.Item(Me.IndexOf(lnkView))
            End Get
        End Property

        Public ReadOnly Property GetByViewID(sViewID As String) As ViewLink
            Get
                Return Me.GetByViewID(sViewID, Nothing)
            End Get
        End Property
        ''' <summary>
        ''' Builds a probe link and searches by equality, so the arguments must match the stored
        ''' ones exactly; the single-argument form finds only a link stored with no or empty
        ''' arguments.
        ''' </summary>
        Public ReadOnly Property GetByViewID(sViewID As String, lstViewArgs As Object()) As ViewLink
            Get
                Return Me.GetByLink(New ViewLink(sViewID, lstViewArgs))
            End Get
        End Property

        Public ReadOnly Property Count() As Int32 Implements System.Collections.ICollection.Count
            Get
                If (m_colItems Is Nothing) Then
                    Return 0
                End If
                Return m_colItems.Count
            End Get
        End Property

        Public Function Contains(lnkView As ViewLink) As Boolean
            If (m_colItems Is Nothing) Then
                Return False
            End If
            Return m_colItems.Contains(lnkView)
        End Function

        ''' <summary>
        ''' ArrayList enumerators throw if the list is added to or removed from during enumeration,
        ''' so items cannot be removed inside a For Each over this collection.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            If (m_colItems Is Nothing) Then
                Return Nothing
            End If
            Return m_colItems.GetEnumerator
        End Function

        ''' <summary>
        ''' Copies the stored references, not copies of the links.
        ''' </summary>
        Public Sub CopyTo(array As System.Array, iArrayIndex As Int32) Implements System.Collections.ICollection.CopyTo
            If (m_colItems Is Nothing = False) Then
                m_colItems.CopyTo(array, iArrayIndex)
            End If
        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                If (m_colItems Is Nothing) Then
                    Return False
                End If
                Return m_colItems.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                If (m_colItems Is Nothing) Then
                    Return Nothing
                End If
                Return m_colItems.SyncRoot
            End Get
        End Property

    End Class

End Namespace
