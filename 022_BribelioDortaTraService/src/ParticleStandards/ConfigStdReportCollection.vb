' Keeps ConfigStdReport objects in a Hashtable keyed by StdReportID, so each ID appears at most
' once and lookups by ID are direct. Add, Remove and RemoveByOwner raise events so a listener can
' act on the item, for example changing it before it is stored. Enumeration, copying and counting
' all go through the Hashtable's values, so their order is not defined.
Namespace ParticleStandards

    Public Class ConfigStdReportCollection

        Implements ICollection

#Region " Member Variables "

        ''' <summary>
        ''' Maps a StdReportID to its ConfigStdReport. The key is the ID at the moment Add stored
        ''' the report.
        ''' </summary>
        Private m_hashConfigs As Hashtable = New Hashtable(16)

#End Region

#Region " Public Events "

        Public Event AddingItem As EventHandler(Of EventArgsStdReport)

        Public Event AddedItem As EventHandler(Of EventArgsStdReport)

        Public Event RemovedItem As EventHandler(Of EventArgsStdReport)

#End Region

#Region " Public Methods "

        Public Function Add(ByVal cfg As ConfigStdReport) As Boolean

            If (m_hashConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If

            ' Checked before AddingItem is raised so duplicates raise no events.
            If Contains(cfg.StdReportID) Then
                Return False
            End If

            Dim args As New EventArgsStdReport(cfg)

            RaiseEvent AddingItem(Me, args)

            ' Checked again because an AddingItem handler may have changed the report's ID or
            ' added another report with that ID. In that case Add returns False and AddedItem is
            ' not raised.
            If Contains(cfg.StdReportID) Then
                Return False
            End If

            Call m_hashConfigs.Add(cfg.StdReportID, cfg)

            RaiseEvent AddedItem(Me, args)

            Return True
        End Function

        Public Function Remove(ByVal iStdReportID As Integer) As Boolean

            ' The Hashtable indexer returns Nothing for a missing key, so an unknown ID returns
            ' False without raising RemovedItem.
            Dim cfg As ConfigStdReport = Item(iStdReportID)

            If cfg Is Nothing Then
                Return False
            End If

            Call m_hashConfigs.Remove(iStdReportID)

            ' Raised after the entry is gone, so handlers already see the collection without it.
            RaiseEvent RemovedItem(Me, New EventArgsStdReport(cfg))

            Return True
        End Function

        Public Function RemoveByOwner(ByVal iOwnerID As Integer) As Boolean

            Dim bRet As Boolean = False

            If m_hashConfigs Is Nothing Then
                Return False
            End If

            Dim bChange As Boolean = False

            ' Removing from a Hashtable while enumerating it breaks the enumerator, so each pass
            ' removes one match, leaves the For Each, and starts again. Three matching reports
            ' take four passes, and the last pass finds none.
            Do

                bChange = False

                For Each cfg As ConfigStdReport In Me

                    If (cfg IsNot Nothing) AndAlso (iOwnerID = cfg.OwnerID) Then
                        Me.Remove(cfg.StdReportID)

                        bRet = True
                        bChange = True

                        Exit For
                    End If
                Next

            Loop While bChange

            Return bRet

        End Function

        Default Public ReadOnly Property Item(ByVal iStdReportID As Integer) As ConfigStdReport
            Get
                If m_hashConfigs Is Nothing Then
                    Return Nothing
                End If

                Return CType(m_hashConfigs(iStdReportID), ConfigStdReport)
            End Get
        End Property

        Public ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                If m_hashConfigs Is Nothing Then
                    Return 0
                End If

                Return m_hashConfigs.Count

            End Get
        End Property

        ''' <summary>
        ''' Scans every report, so the cost grows with Count. Null entries are skipped.
        ''' </summary>
        Public ReadOnly Property CountOwned(ByVal iOwnerID As Integer) As Integer
            Get

                Dim iCount As Integer = 0

                For Each cfg As ConfigStdReport In Me

                    If (cfg IsNot Nothing) AndAlso (iOwnerID = cfg.OwnerID) Then
                        iCount += 1
                    End If

                Next

                Return iCount

            End Get
        End Property

        Public Function Contains(ByVal iStdReportID As Integer) As Boolean

            If m_hashConfigs Is Nothing Then
                Return False
            End If

            Return m_hashConfigs.Contains(iStdReportID)
        End Function

        ''' <summary>
        ''' Enumerates the stored reports in the Hashtable's own order, not in insertion or ID
        ''' order.
        ''' </summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator

            If m_hashConfigs Is Nothing Then
                Return Nothing
            End If

            Return m_hashConfigs.Values.GetEnumerator()
        End Function

        Public Sub CopyTo(array As Array, iArrayIndex As Integer) Implements ICollection.CopyTo

            If m_hashConfigs IsNot Nothing Then
                Call m_hashConfigs.Values.CopyTo(array, iArrayIndex)
            End If

        End Sub

        Public ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                If m_hashConfigs Is Nothing Then
                    Return False
                End If

                Return m_hashConfigs.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                If m_hashConfigs Is Nothing Then
                    Return Nothing
                End If

                Return m_hashConfigs.SyncRoot
            End Get
        End Property

#End Region

    End Class

End Namespace
