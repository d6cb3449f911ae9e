' Keeps the location configurations of a standard report in an ArrayList, with at most one per
' LocationID when items come in through Add, and raises events so listeners can follow changes.
' Add looks up the LocationID before storing, then raises AddingItem and AddedItem with the same
' args object. Remove and RemoveAt raise RemovedItem after the list has changed, and Clear raises
' Clearing before emptying it. Clone builds a fresh collection through Add from item clones, and
' Sort orders by LocationName through a private comparer.
Imports System.ComponentModel

Namespace ParticleStandards
    Public Class ConfigStdReportLocationCollection
        Implements ICollection, ICloneable

        ''' <summary>
        ''' Starts empty. The ArrayList constructor can replace it with a caller's list, which is
        ''' then shared rather than copied, so changes made directly to that list bypass the
        ''' duplicate check and raise no events.
        ''' </summary>
        Private m_colConfigs As ArrayList = New ArrayList()

        Public Event AddingItem As EventHandler(Of EventArgsStdReportLocation)
        Public Event AddedItem As EventHandler(Of EventArgsStdReportLocation)
        Public Event RemovedItem As EventHandler(Of EventArgsStdReportLocation)
        Public Event Clearing As EventHandler(Of EventArgs)

        Sub New()
        End Sub

        Sub New(ByVal colConfigs As ArrayList)
            If colConfigs IsNot Nothing Then
                m_colConfigs = colConfigs
            End If
        End Sub

        ''' <summary>
        ''' Items are re-added through Add, so the copy has none of this collection's event
        ''' handlers, and a later item whose LocationID was already copied is dropped. Each item's
        ''' Clone result is cast back to ConfigStdReportLocation.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim colClone As New ConfigStdReportLocationCollection()
            If colClone IsNot Nothing Then
                Dim cfg As ConfigStdReportLocation
                For Each cfg In Me
                    If cfg IsNot Nothing Then
                        colClone.Add(CType(cfg.Clone(), ConfigStdReportLocation))
                    End If
                Next
            End If
            Return colClone
        End Function

        Public Function Add(ByVal cfg As ConfigStdReportLocation) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If
            ' Uniqueness is by LocationID only: with an item of LocationID 5 stored, adding any
            ' other item with LocationID 5 returns False and raises no event, whatever its ID.
            If GetByLocationID(cfg.LocationID) IsNot Nothing Then
                Return False
            End If

            Dim e As New EventArgsStdReportLocation(cfg)
            ' AddingItem fires before the item is stored, so handlers still see the old list; an
            ' exception thrown by a handler leaves the item out.
            RaiseEvent AddingItem(Me, e)

            m_colConfigs.Add(cfg)
            RaiseEvent AddedItem(Me, e)
            Return True
        End Function

        Public Function Remove(ByVal cfg As ConfigStdReportLocation) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If
            If Not Contains(cfg) Then
                Return False
            End If
            m_colConfigs.Remove(cfg)
            RaiseEvent RemovedItem(Me, New EventArgsStdReportLocation(cfg))
            Return True
        End Function

        Public Function RemoveAt(ByVal iIndex As Integer) As Boolean
            ' An out-of-range index returns False instead of throwing: with Count 3, indexes 0 to
            ' 2 are removed while 3 or -1 return False.
            If (m_colConfigs Is Nothing) OrElse (iIndex < 0) OrElse (iIndex >= m_colConfigs.Count) Then
                Return False
            End If

            Dim cfg As ConfigStdReportLocation = CType(m_colConfigs(iIndex), ConfigStdReportLocation)
            m_colConfigs.RemoveAt(iIndex)
            RaiseEvent RemovedItem(Me, New EventArgsStdReportLocation(cfg))
            Return True
        End Function

        Public Sub Clear()
            If m_colConfigs IsNot Nothing Then
                ' Clearing fires while the items are still present, so handlers can read them; no
                ' RemovedItem follows for the individual items.
                RaiseEvent Clearing(Me, System.EventArgs.Empty)
                m_colConfigs.Clear()
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ConfigStdReportLocation
            Get
                If m_colConfigs Is Nothing Then
                    Return Nothing
                End If
                ' Unlike RemoveAt, this does not check the index range, so an invalid index throws
                ' from the ArrayList indexer.
                Return CType(m_colConfigs(iIndex), ConfigStdReportLocation)
            End Get
        End Property

        Public Function GetByID(ByVal iID As Integer) As ConfigStdReportLocation
            If m_colConfigs IsNot Nothing Then
                ' Returns the first item with the given ID, skipping Nothing entries, or Nothing
                ' when none matches.
                For Each cfg As ConfigStdReportLocation In m_colConfigs
                    If (cfg IsNot Nothing) AndAlso (cfg.ID = iID) Then
                        Return cfg
                    End If
                Next
            End If
            Return Nothing
        End Function

        Public Function GetByLocationID(ByVal iLocationID As Integer) As ConfigStdReportLocation
            If m_colConfigs IsNot Nothing Then
                For Each cfg As ConfigStdReportLocation In m_colConfigs
                    If (cfg IsNot Nothing) AndAlso (cfg.LocationID = iLocationID) Then
                        Return cfg
                    End If
                Next
            End If
            Return Nothing
        End Function

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                If m_colConfigs Is Nothing Then
                    Return 0
                End If
                Return m_colConfigs.Count
            End Get
        End Property

        Public Function Contains(ByVal cfg As ConfigStdReportLocation) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If
            Return m_colConfigs.Contains(cfg)
        End Function

        Public Function IndexOf(ByVal cfg As ConfigStdReportLocation) As Integer
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return -1
            End If
            Return m_colConfigs.IndexOf(cfg)
        End Function

        ''' <summary>
        ''' Hands out the live ArrayList enumerator, so adding, removing or sorting during a For
        ''' Each makes the next step throw InvalidOperationException.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If m_colConfigs Is Nothing Then
                Return Nothing
            End If
            Return m_colConfigs.GetEnumerator()
        End Function

        Public Sub CopyTo(ByVal array As Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
            If m_colConfigs IsNot Nothing Then
                m_colConfigs.CopyTo(array, iArrayIndex)
            End If
        End Sub

        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                If m_colConfigs Is Nothing Then
                    Return False
                End If
                Return m_colConfigs.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                If m_colConfigs Is Nothing Then
                    Return Nothing
                End If
                Return m_colConfigs.SyncRoot
            End Get
        End Property

        Public Sub Sort()
            If m_colConfigs IsNot Nothing Then
                ' ArrayList.Sort is not stable, so items with equal LocationName may change their
                ' relative order; no event is raised.
                m_colConfigs.Sort(New SortByLocationName)
            End If
        End Sub

        Private Class SortByLocationName
            Implements IComparer

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                ' Nothing entries sort before all items: Compare(Nothing, item) gives -1,
                ' Compare(item, Nothing) gives 1, and two Nothings give 0.
                If (x Is Nothing) AndAlso (y Is Nothing) Then Return 0
                If (y Is Nothing) Then Return 1
                If (x Is Nothing) Then Return -1

                Dim c1 As ConfigStdReportLocation = CType(x, ConfigStdReportLocation)
                Dim c2 As ConfigStdReportLocation = CType(y, ConfigStdReportLocation)

                Return c1.LocationName.CompareTo(c2.LocationName)
            End Function
        End Class

    End Class
End Namespace
