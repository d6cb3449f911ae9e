Namespace Locations
    ''' <summary>Stores and works with location configurations.</summary>
    Public Class LocationCollection : Implements ICollection

        ''' <summary>
        ''' Keyed by location ID, so each ID appears at most once.
        ''' </summary>
        Private m_hashConfigs As Hashtable

#Region "Initialization ------------------------------------- ---------------------------------------"
        Public Sub New()
            MyBase.New()
            m_hashConfigs = New Hashtable(1000)
        End Sub

        Public Sub New(ByVal hashLocations As Hashtable)
            MyBase.New()
            m_hashConfigs = New Hashtable(1000)
            If (Not (hashLocations Is Nothing)) Then
                ' Only the values are used, and each is re-keyed by its own ID. Nothing values and
                ' repeated IDs are dropped silently by Add. A value that is not a ConfigLocation
                ' throws InvalidCastException.
                For Each de As DictionaryEntry In hashLocations
                    Add(CType(de.Value, ConfigLocation))
                Next
            End If
        End Sub
#End Region

#Region "Access to Data - Hashable Collection -------------------------------------- ---------------------------------------"
        ''' <summary>Add a location configuration item to the collection.</summary>
        ''' <returns>Returns true if ConfigLocation added to collection or false if ConfigLocation
        ''' id duplicate or otherwise can not be added.</returns>
        Public Function Add(ByVal cfgLoc As ConfigLocation) As Boolean
            If (m_hashConfigs Is Nothing Or cfgLoc Is Nothing) Then
                Return (False)
            End If

            ' Checked first because Hashtable.Add throws on a duplicate key; this way a duplicate
            ' just returns False.
            If (Contains(cfgLoc.ID)) Then
                Return (False)
            End If

            m_hashConfigs.Add(cfgLoc.ID, cfgLoc)
            Return (True)
        End Function

        Default Public ReadOnly Property Item(ByVal iLocID As Integer) As ConfigLocation
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return Nothing
                End If

                ' Hashtable returns Nothing for a missing key, so an unknown ID gives Nothing
                ' rather than an exception.
                Return (CType(m_hashConfigs(iLocID), ConfigLocation))
            End Get
        End Property
#End Region

#Region "Access to Data - Standard Collection Interface  ---------------------------------------- ---------------------------------------"
        ''' <summary>Gets number of items in collection.</summary>
        Public ReadOnly Property Count() As Integer Implements ICollection.Count
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return (0)
                End If

                Return (m_hashConfigs.Count)
            End Get
        End Property

        ''' <summary>Determines if collection contains the given location.</summary>
        ''' <remarks>Just a wrapper around some ops that we actually use.</remarks>
        Public Function Contains(ByVal iLocID As Integer) As Boolean
            If (m_hashConfigs Is Nothing) Then
                Return (False)
            End If

            Return (m_hashConfigs.Contains(iLocID))
        End Function

        ''' <summary>Gets enumerator to collection.</summary>
        ''' <remarks>Just a wrapper around some ops that we actually use.</remarks>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            If (m_hashConfigs Is Nothing) Then
                Return (Nothing)
            End If

            ' Yields ConfigLocation values in no defined order, not keys or DictionaryEntry pairs.
            Return (m_hashConfigs.Values.GetEnumerator())
        End Function

        ''' <summary>Copy all the elements of the current collection to a compatible one-dimensional array.</summary>
        Public Sub CopyTo(ByVal array As Array, ByVal iArrayIndex As Integer) Implements ICollection.CopyTo
            If (m_hashConfigs Is Nothing) Then
                Exit Sub
            End If

            ' Unlike the enumerator, Hashtable.CopyTo writes DictionaryEntry pairs, so the target
            ' array must accept DictionaryEntry.
            m_hashConfigs.CopyTo(array, iArrayIndex)
        End Sub

        ''' <summary>Returns true for synchronized, false otherwise.</summary>
        Public ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return (False)
                End If

                Return (m_hashConfigs.IsSynchronized)
            End Get
        End Property

        ''' <summary>Gets the object to use for synchronized access.</summary>
        Public ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
            Get
                If (m_hashConfigs Is Nothing) Then
                    Return (Nothing)
                End If

                Return (m_hashConfigs.SyncRoot)
            End Get
        End Property
#End Region
    End Class
End Namespace
