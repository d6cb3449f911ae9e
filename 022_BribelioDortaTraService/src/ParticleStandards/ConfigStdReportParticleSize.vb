' Holds the particle-size settings of a standard report: each ConfigStdReportParticleSize carries
' an ID, a report ID and a particle-size DataType, and its setters mark the inherited WasModified
' flag only when a value really changes. Equality between entries is defined over those three
' fields. The collection below stores entries in an ArrayList and raises events around adding,
' removing and clearing. Its Add keeps particle sizes unique through GetByDataType, while
' Contains, IndexOf and Remove use the full equality, so the two checks can disagree. Clone copies
' item clones through Add, and Sort orders entries by the DataType's CompareTo.
Imports DortaTra.Core
Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Database
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace ParticleStandards
    Public Class ConfigStdReportParticleSize
        Inherits Config

        ''' <summary>
        ''' ID and StdReportID start at -1 until assigned; assigning -1 again to a new instance
        ''' leaves WasModified untouched.
        ''' </summary>
        Private m_iID As Integer = -1
        Private m_iStdReportID As Integer = -1
        ''' <summary>
        ''' Starts as a DataType instance rather than Nothing, so the setter and Equals can call
        ''' Equals on it for a new entry.
        ''' </summary>
        Private m_typeParticleSize As DataType = New DataType(String.Empty)

        Sub New()
        End Sub

        Public Property ID As Integer
            Get
                Return m_iID
            End Get
            Set(ByVal iValue As Integer)
                ' Setting ID to 7 when it is already 7 leaves WasModified as it was, while setting
                ' 8 stores the value and sets the flag. Nothing in this class clears the flag.
                If m_iID <> iValue Then
                    m_iID = iValue
                    Me.WasModified = True
                End If
            End Set
        End Property

        Public Property StdReportID As Integer
            Get
                Return m_iStdReportID
            End Get
            Set(ByVal iValue As Integer)
                If m_iStdReportID <> iValue Then
                    m_iStdReportID = iValue
                    Me.WasModified = True
                End If
            End Set
        End Property

        Public Property ParticleSize() As DataType
            Get
                Return m_typeParticleSize
            End Get
            Set(value As DataType)
                ' DataType.Equals decides whether the value changed, so assigning a distinct but
                ' equal DataType keeps the old instance and does not mark the entry modified.
                If Not m_typeParticleSize.Equals(value) Then
                    m_typeParticleSize = value
                    Me.WasModified = True
                End If
            End Set
        End Property

        ''' <summary>Use this function to compare configuration objects.</summary>
        Public Overloads Function Equals(ByVal cfg As ConfigStdReportParticleSize) As Boolean
            ' ID, report and particle size are compared, so unsaved entries at -1 differ when their
            ' report or particle size differs.
            If cfg Is Nothing Then Return False
            If Not (m_iID = cfg.m_iID) Then Return False
            If Not (m_iStdReportID = cfg.m_iStdReportID) Then Return False
            If Not m_typeParticleSize.Equals(cfg.m_typeParticleSize) Then Return False

            Return True
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' The collection's Contains, Remove and IndexOf go through ArrayList, which calls this
            ' override, so they match by ID, report and particle size.
            If obj IsNot Nothing AndAlso TypeOf obj Is ConfigStdReportParticleSize Then
                Return Equals(CType(obj, ConfigStdReportParticleSize))
            End If
            Return False
        End Function

    End Class

End Namespace

#Region "******************** Config Collection Class ***************************************"

Namespace ParticleStandards
    ''' <summary>
    ''' Particle sizes of a report, at most one per ParticleSize when filled through Add, while
    ''' removal and lookup by instance match by ID, report and particle size.
    ''' </summary>
    Public Class ConfigStdReportParticleSizeCollection
        Implements ICollection, ICloneable

        ''' <summary>
        ''' Starts empty. The ArrayList constructor can swap in a caller's list, shared rather than
        ''' copied, whose contents skip the ParticleSize check and raise no events.
        ''' </summary>
        Private m_colConfigs As ArrayList = New ArrayList()

        Public Event AddingItem As EventHandler(Of EventArgsStdReportParticleSize)
        Public Event AddedItem As EventHandler(Of EventArgsStdReportParticleSize)
        Public Event RemovedItem As EventHandler(Of EventArgsStdReportParticleSize)
        Public Event Clearing As EventHandler(Of EventArgs)

        Sub New()
        End Sub

        Sub New(ByVal colConfigs As ArrayList)
            If colConfigs IsNot Nothing Then
                m_colConfigs = colConfigs
            End If
        End Sub

        ''' <summary>
        ''' Re-adding through Add means the copy has none of this collection's handlers and keeps
        ''' only the first item for each ParticleSize. Each item is cloned through Clone and cast
        ''' back.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim colClone As New ConfigStdReportParticleSizeCollection()
            If colClone IsNot Nothing Then
                Dim cfg As ConfigStdReportParticleSize
                For Each cfg In Me
                    If cfg IsNot Nothing Then
                        colClone.Add(CType(cfg.Clone(), ConfigStdReportParticleSize))
                    End If
                Next
            End If
            Return colClone
        End Function

        Public Function Add(ByVal cfg As ConfigStdReportParticleSize) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If
            ' Uniqueness is by ParticleSize alone: with an entry of ID 3 and size S stored, a new
            ' entry with ID -1 and size S returns False, even though Contains would report it
            ' absent because the IDs differ.
            If (GetByDataType(cfg.ParticleSize) IsNot Nothing) Then
                Return False
            End If

            Dim e As New EventArgsStdReportParticleSize(cfg)
            ' AddingItem is raised before storing and AddedItem after, both with the same args
            ' object; an exception from a handler stops the item from being stored.
            RaiseEvent AddingItem(Me, e)

            m_colConfigs.Add(cfg)
            RaiseEvent AddedItem(Me, e)
            Return True
        End Function

        Public Function Remove(ByVal cfg As ConfigStdReportParticleSize) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If
            ' Matches the first item with the same ID, report and particle size, which may be a
            ' different object than cfg;
            ' the event still reports cfg.
            If Not m_colConfigs.Contains(cfg) Then
                Return False
            End If
            m_colConfigs.Remove(cfg)
            RaiseEvent RemovedItem(Me, New EventArgsStdReportParticleSize(cfg))
            Return True
        End Function

        Public Function RemoveAt(ByVal iIndex As Integer) As Boolean
            ' Out-of-range indexes return False rather than throw; the item is read first so
            ' RemovedItem can carry it.
            If (m_colConfigs Is Nothing) OrElse (iIndex < 0) OrElse (iIndex >= m_colConfigs.Count) Then
                Return False
            End If

            Dim cfg As ConfigStdReportParticleSize = CType(m_colConfigs(iIndex), ConfigStdReportParticleSize)
            m_colConfigs.RemoveAt(iIndex)
            RaiseEvent RemovedItem(Me, New EventArgsStdReportParticleSize(cfg))
            Return True
        End Function

        Public Sub Clear()
            If m_colConfigs IsNot Nothing Then
                ' Clearing fires while the items are still there; no RemovedItem is raised for
                ' them.
                RaiseEvent Clearing(Me, System.EventArgs.Empty)
                m_colConfigs.Clear()
            End If
        End Sub

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As ConfigStdReportParticleSize
            Get
                If m_colConfigs Is Nothing Then
                    Return Nothing
                End If
                ' Unlike RemoveAt, this does not check the index range, so a bad index throws from
                ' the ArrayList indexer.
                Return CType(m_colConfigs(iIndex), ConfigStdReportParticleSize)
            End Get
        End Property

        Public Function GetByDataType(ByVal typeParticleSize As DataType) As ConfigStdReportParticleSize
            ' Goes through this collection's enumerator and calls Equals on each stored
            ' ParticleSize with the argument. It returns the first match, or Nothing when none
            ' matches, and skips Nothing entries.
            For Each cfg As ConfigStdReportParticleSize In Me
                If cfg IsNot Nothing Then
                    If cfg.ParticleSize.Equals(typeParticleSize) Then
                        Return cfg
                    End If
                End If
            Next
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

        Public Function Contains(ByVal cfg As ConfigStdReportParticleSize) As Boolean
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return False
            End If
            ' Matches through the Equals override, so an equal but distinct instance counts as
            ' contained; a Nothing argument returns False.
            Return m_colConfigs.Contains(cfg)
        End Function

        Public Function IndexOf(ByVal cfg As ConfigStdReportParticleSize) As Integer
            If (m_colConfigs Is Nothing) OrElse (cfg Is Nothing) Then
                Return -1
            End If
            Return m_colConfigs.IndexOf(cfg)
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If m_colConfigs Is Nothing Then
                Return Nothing
            End If
            ' Returns the live ArrayList enumerator, so changing the list during a For Each,
            ' including through Add or Remove, makes the next step throw
            ' InvalidOperationException.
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
                ' Orders entries by ParticleSize's CompareTo. ArrayList.Sort is not stable, so
                ' entries that compare equal may swap places, and no event is raised.
                m_colConfigs.Sort(New SortByParticleSize)
            End If
        End Sub

        Private Class SortByParticleSize
            Implements IComparer

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
                ' Nothing entries go first: Compare(Nothing, item) is -1, Compare(item, Nothing)
                ' is 1, and two Nothings are 0.
                If (x Is Nothing) AndAlso (y Is Nothing) Then Return 0
                If (y Is Nothing) Then Return 1
                If (x Is Nothing) Then Return -1

                Dim c1 As ConfigStdReportParticleSize = CType(x, ConfigStdReportParticleSize)
                Dim c2 As ConfigStdReportParticleSize = CType(y, ConfigStdReportParticleSize)

                Return c1.ParticleSize.CompareTo(c2.ParticleSize)
            End Function
        End Class

    End Class
End Namespace
#End Region
