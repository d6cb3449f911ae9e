' Holds StdRules instances keyed by StandardTypeString in a Hashtable that the constructor fills
' once and nothing changes afterwards. Lookups by type string, Count and enumeration all read that
' table, and enumeration yields the rules themselves in no fixed order.
Imports System.Collections

Namespace ParticleStandards
    Public Class StdRulesCollection
        Implements ICollection

        Private m_hashItems As Hashtable

        ''' <summary>
        ''' Nothing entries are skipped. A second rule with the same StandardTypeString makes
        ''' Hashtable.Add throw ArgumentException, and an element that is not a StdRules fails the
        ''' cast in For Each.
        ''' </summary>
        Public Sub New(ByVal colStdRules As ArrayList)
            mybase.New()
            m_hashItems = New Hashtable(8)

            If colStdRules Is Nothing = False Then
                For Each rules As StdRules In colStdRules
                    If rules Is Nothing = False Then
                        Me.m_hashItems.Add(rules.StandardTypeString, rules)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' An unknown type string returns Nothing, as the Hashtable indexer does for a missing key.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal sStdTypeString As String) As StdRules
            Get
                If m_hashItems Is Nothing Then Return Nothing
                Return CType(m_hashItems.Item(sStdTypeString), StdRules)
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                If m_hashItems Is Nothing Then Return 0
                Return m_hashItems.Count
            End Get
        End Property

        Public Function Contains(ByVal sStdTypeString As String) As Boolean
            If m_hashItems Is Nothing Then Return False
            Return m_hashItems.Contains(sStdTypeString)
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator _
                Implements System.Collections.IEnumerable.GetEnumerator
            If m_hashItems Is Nothing Then Return Nothing
            Return m_hashItems.Values.GetEnumerator
        End Function

        ''' <summary>
        ''' Copies the Hashtable's DictionaryEntry pairs rather than bare StdRules, so the target
        ''' array must accept DictionaryEntry.
        ''' </summary>
        Public Sub CopyTo(ByVal array As System.Array,
                ByVal iArrayIndex As Integer) _
                Implements ICollection.CopyTo
            If m_hashItems Is Nothing Then Return
            m_hashItems.CopyTo(array, iArrayIndex)
        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean _
                Implements ICollection.IsSynchronized
            Get
                If m_hashItems Is Nothing Then Return False
                Return m_hashItems.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object _
                Implements ICollection.SyncRoot
            Get
                If m_hashItems Is Nothing Then Return Nothing
                Return m_hashItems.SyncRoot
            End Get
        End Property
    End Class
End Namespace
