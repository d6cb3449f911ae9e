Imports DortaTra.DataStructures.DataSets
Imports DortaTra.Core

Namespace ParticleStandards


    ''' <summary>
    ''' Represents a table of concentration limits.
    ''' </summary>
    Public Class ConcentrationLimitTable
        Implements System.Collections.ICollection


        ''' <summary>
        ''' Gets the type of unit that is used for all concentration values
        ''' this table represents.
        ''' </summary>
        ''' <value>
        ''' A Units value, or Nothing if the type of unit is not known.
        ''' </value>
        ''' <code>
        ''' '\\Get the type of unit that is used for all concentration values 
        ''' '\\this table represents.
        ''' 
        ''' Private Sub DoGetUnitType(ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim unitsLimits As DortaTra.DataStructures.DataSets.Units
        '''     unitsLimits = tblLimits.Units
        ''' 
        '''     If (unitsLimits Is Nothing) = False Then
        '''         If unitsLimits.Equals(DortaTra.DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter) Then
        '''             MessageBox.Show("The table uses particles per cubic meters.")
        '''         End If
        '''     End If
        ''' End Sub
        ''' </code>
        Public Property Units() As Global.DortaTra.DataStructures.DataSets.Units
            Get
                ' Setting Units only relabels the table. Stored limits are not converted.
                Return m_unitsLimits
            End Get

            Set(ByVal sType As Global.DortaTra.DataStructures.DataSets.Units)
                m_unitsLimits = sType
            End Set
        End Property

        ''' <summary>
        ''' Adds a concentration limit to this table.
        ''' </summary>
        ''' <param name="clsLevel">
        ''' The enumeration value that represents the
        ''' ISO-14644 classification level.
        ''' </param>
        ''' <param name="typeParticleSize">
        ''' A DataType value that represents 
        ''' the type of particle count that
        ''' the new concentration limit is being added for.
        ''' </param>
        ''' <param name="dLimit">
        ''' A positive Double that represents the
        ''' concentration limit being added.
        ''' </param>
        ''' <returns>
        ''' True if the limit was added to this table, false otherwise.
        ''' </returns>
        Public Function Add( _
         ByVal clsLevel As ClassLevel, ByVal typeParticleSize As DataType, ByVal dLimit As Double) As Boolean

            ' Add reports failure by returning False rather than throwing. typeParticleSize must
            ' not be Nothing because it is dereferenced below.
            If m_hashLimits Is Nothing OrElse clsLevel Is Nothing Then

                Return False
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   The argument must represent an airborne particle count,
            '   and have a positive concentration limit.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If typeParticleSize.IsParticleCount() = False Then

                Return False
            End If

            If typeParticleSize.IsAirborneParticle() = False Then

                Return False
            End If

            ' Zero is accepted, so a stored 0 is a real limit meaning none allowed. GetLimit keeps
            ' it distinct from -1.
            If dLimit < 0 Then

                Return False
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Create a key for the new entry.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim key As ConcentrationLimitTableKey
            key = New ConcentrationLimitTableKey(clsLevel, typeParticleSize)

            If key Is Nothing Then

                Return False
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Determine if there is already an entry that has the
            '   same key as the entry being added.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If m_hashLimits.Contains(key) Then

                ' The first value wins: a repeated class and size pair is refused and the stored
                ' limit is left unchanged.
                Return False
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Add the new concentration limit.
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Dim entry As ConcentrationLimitTableEntry
            ' The entry repeats the class and size so that enumerating the values yields them
            ' without the private key type.
            entry = New ConcentrationLimitTableEntry(clsLevel, typeParticleSize, dLimit)

            m_hashLimits.Add(key, entry)

            Return True

        End Function  'Add

        ''' <summary>
        ''' Gets a collection of the classification levels in
        ''' this ConcentrationLimitsTable.
        ''' </summary>
        ''' <value>
        ''' A ClassLevelCollectionReadOnly, or Nothing if 
        ''' this table is empty or invalid.
        ''' </value>
        ''' <code>
        ''' '\\Get a ClassLevel comprised of the classification levels 
        ''' '\\in a ConcentrationLimitTable.
        ''' 
        ''' Private Sub DoGetClassLevels(ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim colClassLevels As Bribelio.DortaTra.Service.ParticleStandards.ClassLevelCollectionReadOnly
        '''     colClassLevels=tblLimits.ClassLevels
        ''' End Sub
        ''' </code>
        Public ReadOnly Property ClassLevels() As ClassLevelCollectionReadOnly
            Get

                ' An empty table gives an empty collection. Nothing is returned only when there is
                ' no hashtable.
                Dim lstLevels As System.Collections.ArrayList
                lstLevels = New System.Collections.ArrayList()

                If (m_hashLimits Is Nothing OrElse lstLevels Is Nothing) Then

                    Return Nothing
                End If

                Dim key As ConcentrationLimitTableKey

                For Each key In m_hashLimits.Keys

                    If key Is Nothing Then
                        Continue For
                    End If

                    If key.ClassLevel Is Nothing Then
                        Continue For
                    End If

                    ' Contains uses ClassLevel.Equals, so separate instances with the same Type
                    ' string count once.
                    If lstLevels.Contains(key.ClassLevel) Then
                        Continue For
                    End If

                    lstLevels.Add(key.ClassLevel)

                Next key

                ' ArrayList.Sort uses ClassLevel.CompareTo, so CannotClassify and OutOfRange, if
                ' present, end up last.
                lstLevels.Sort()
                Return (New ClassLevelCollectionReadOnly(lstLevels))

            End Get
        End Property

        ''' <summary>
        ''' Gets a collection of the sizes of particles defined in this table.
        ''' </summary>
        ''' <value>
        ''' Returns a System.Collections.ICollection that contains the
        ''' unique DataType values that represent the sizes of particles
        ''' in this table.
        ''' </value>
        ''' <code>
        ''' '\\Get a collection of the sizes of particles defined 
        ''' '\\in a ConcentrationLimitTable.
        ''' 
        ''' Private Sub DoGetLimitSizes(ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim lstSizes As System.Collections.ICollection
        '''     lstSizes=tblLimits.ParticleSizes
        ''' End Sub
        ''' </code>
        Public ReadOnly Property ParticleSizes() As System.Collections.ICollection
            Get

                Dim lstSizes As System.Collections.ArrayList
                lstSizes = New System.Collections.ArrayList()

                If (m_hashLimits Is Nothing OrElse lstSizes Is Nothing) Then

                    Return Nothing
                End If

                Dim key As ConcentrationLimitTableKey

                For Each key In m_hashLimits.Keys

                    If key Is Nothing Then
                        Continue For
                    End If

                    ' Add stores only particle-count types, so this filter drops nothing that was
                    ' added through Add.
                    If key.ParticleSize.IsParticleCount() = False Then
                        Continue For
                    End If

                    If lstSizes.Contains(key.ParticleSize) Then
                        Continue For
                    End If

                    lstSizes.Add(key.ParticleSize)

                Next key

                lstSizes.Sort()
                Return lstSizes

            End Get
        End Property

        ''' <summary>
        ''' Gets the concentration limit for a cell that represents 
        ''' a specified classification level and particle size.
        ''' </summary>
        ''' <param name="clsLevel">
        ''' The classification level for the cell whose
        ''' concentration limit is being retrieved.
        ''' </param>
        ''' <param name="typeParticleSize">
        ''' The type of particle size for the cell whose
        ''' concentration limit is being retrieved.
        ''' </param>
        ''' <returns>
        ''' A nonnegative Double that represents the concentration limit,
        ''' or -1 if there is no limit for the cell.
        ''' </returns>
        ''' <code>
        ''' '\\Get the concentration limit for a specified combination of
        ''' '\\classification level and particle size.
        ''' 
        ''' Private Sub DoGetLimit(ByVal cls As Bribelio.DortaTra.Service.ParticleStandards.ClassLevel, ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim dLimit As Double
        '''     dLimit=tblLimits.GetLimit(cls, DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.3))
        ''' End Sub
        ''' </code>
        Public Function GetLimit( _
            ByVal clsLevel As ClassLevel, ByVal typeParticleSize As DataType) As Double

            If m_hashLimits Is Nothing Then

                Return -1
            End If

            Dim objLimit As Object
            ' A Hashtable returns Nothing for a missing key instead of throwing. A Nothing class
            ' level never matches a stored key, so it gives -1. typeParticleSize must not be
            ' Nothing because hashing the key dereferences it.
            objLimit = m_hashLimits.Item(New ConcentrationLimitTableKey(clsLevel, typeParticleSize))

            If objLimit Is Nothing Then

                Return -1
            End If

            Dim entry As ConcentrationLimitTableEntry
            ' Entries are structures, so this unboxes a copy.
            entry = CType(objLimit, ConcentrationLimitTableEntry)

            Return entry.ConcentrationLimit

        End Function


#Region " System.Collections.ICollection Interface "

        ''' <summary>
        ''' Gets the number of entries in this ConcentrationLimitTable.
        ''' No error is raised if there are no entries, zero is returned.
        ''' </summary>
        ''' <value>
        ''' A nonnegative Integer that represents the number of
        ''' entries in this ConcentrationLimitTable.
        ''' </value>
        ''' <code>
        ''' '\\Get the number of concentration limits in a 
        ''' '\\ConcentrationLimitTable.
        ''' 
        ''' Private Sub DoGetLimits(ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim iLimits As Integer
        '''     iLimits=tblLimits.Count()
        ''' End Sub
        ''' </code>
        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get

                If m_hashLimits Is Nothing Then

                    Return 0
                End If

                ' One entry for each distinct class and size pair. For example, the British 5295
                ' table holds 31 entries.
                Return m_hashLimits.Count

            End Get
        End Property

        ''' <summary>
        ''' Determines if this ConcentrationLimitTable contains a
        ''' concentration limit for a specified combination of
        ''' classification level and particle size.
        ''' </summary>
        ''' <param name="clsLevel">
        ''' The ClassLevel that represents
        ''' the classification level in question.
        ''' </param>
        ''' <param name="typeParticleSize">
        ''' The type of particle size in question.      
        ''' </param>
        ''' <returns>
        ''' Returns True if a concentration limit has been set
        ''' for the specified classification level and
        ''' particle size, returns False otherwise.
        ''' </returns>
        ''' <code>
        ''' '\\Determine if a concentration limit table has a limit for a
        ''' '\\specified combination of classification level and particle 
        ''' '\\size.
        ''' 
        ''' Private Sub DoContainsLimit(ByVal cls As Bribelio.DortaTra.Service.ParticleStandards.ClassLevel, ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim bContains As Boolean
        '''     Dim typeParticleSize As DortaTra.DataStructures.DataSets.DataType
        '''
        '''     typeParticleSize = DortaTra.DataStructures.DataSets.DataType.CreateAirborneParticleCountType(0.3)
        '''     bContains = tblLimits.Contains(cls, typeParticleSize)
        '''
        '''     If bContains = False Then
        '''         MessageBox.Show("The table has no limit for this class and size.")
        '''     End If        
        ''' End Sub
        ''' </code>
        Public Function Contains( _
         ByVal clsLevel As ClassLevel, ByVal typeParticleSize As DataType) As Boolean

            If m_hashLimits Is Nothing Then

                Return False
            End If

            Dim key As ConcentrationLimitTableKey
            key = New ConcentrationLimitTableKey(clsLevel, typeParticleSize)

            Return m_hashLimits.Contains(key)

        End Function

        ''' <summary>
        ''' Returns an enumerator that can be used to iterate through
        ''' the entries in this ConcentrationLimitTable.
        ''' </summary>
        ''' <returns>
        ''' Returns a System.Collections.IEnumerator that can be used
        ''' to iterate through the entries in this 
        ''' ConcentrationLimitTable.
        ''' </returns>
        ''' <code>
        ''' '\\Get an enumerator that can be used to iterate through a 
        ''' '\\ConcentrationLimitTable.
        ''' 
        ''' Private Sub DoGetEnumerator(ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim objEnumerator As System.Collections.IEnumerator
        '''     objEnumerator=tblLimits.GetEnumerator()
        '''     
        '''     While objEnumerator.MoveNext()
        '''     End While
        ''' End Sub
        ''' </code>
        Public Function GetEnumerator() As System.Collections.IEnumerator _
            Implements System.Collections.IEnumerable.GetEnumerator

            If m_hashLimits Is Nothing Then

                Return Nothing
            End If

            ' Enumeration yields ConcentrationLimitTableEntry values, not keys or DictionaryEntry
            ' pairs, in unspecified hashtable order.
            Return m_hashLimits.Values.GetEnumerator()
        End Function

        ''' <summary>
        ''' Copies the entries in this ConcentrationLimitTable to a
        ''' Array, starting at a particular Array index.
        ''' </summary>
        ''' <param name="array">
        ''' The System.Array that is the destination of the entries
        ''' copied from this ConcentrationLimitTable. 
        ''' The System.Array must have zero-based indexing.
        ''' </param>
        ''' <param name="iArrayIndex">
        ''' The zero-based index in Array at which copying begins.
        ''' </param>
        ''' <code>
        ''' '\\Copy the entries from a ConcentrationLimitTable to an array.
        ''' 
        ''' Private Sub DoCopyTo(ByVal tblLimits As Bribelio.DortaTra.Service.ParticleStandards.ConcentrationLimitTable)
        '''     Dim arrLimits(tblLimits.Count - 1) As Object
        '''     tblLimits.CopyTo(arrLimits, 0)
        ''' End Sub
        ''' </code>
        Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo

            If m_hashLimits Is Nothing Then

                Return
            End If

            ' Hashtable.CopyTo writes DictionaryEntry items holding key and entry. This differs
            ' from GetEnumerator, which yields only entries. The array needs Count free slots
            ' starting at iArrayIndex.
            m_hashLimits.CopyTo(array, iArrayIndex)

        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get

                If m_hashLimits Is Nothing Then

                    Return False
                End If

                Return m_hashLimits.IsSynchronized

            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get

                If m_hashLimits Is Nothing Then

                    Return Nothing
                End If

                Return m_hashLimits.SyncRoot

            End Get
        End Property

#End Region


        Private m_hashLimits As System.Collections.Hashtable

        Private m_unitsLimits As Global.DortaTra.DataStructures.DataSets.Units


        ''' <summary>
        ''' A lookup key that pairs a class level with a particle size. There is one table entry per
        ''' key.
        ''' </summary>
        Private Class ConcentrationLimitTableKey


            Public ReadOnly ClassLevel As ClassLevel

            Public ReadOnly ParticleSize As DataType


            Public Sub New( _
             ByVal clsLevel As ClassLevel, ByVal typeParticleSize As DataType)

                Me.ClassLevel = clsLevel
                Me.ParticleSize = typeParticleSize

            End Sub


            ''' <summary>
            ''' Equal keys must hash alike. The class part uses ClassLevel.Type, the same string
            ''' ClassLevel.Equals compares. A Nothing class level contributes 0, but a Nothing
            ''' ParticleSize throws here.
            ''' </summary>
            Public Overrides Function GetHashCode() As Integer

                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Get the hash codes for the constituent parts of the key.
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                Dim iClsLevel As Integer = 0

                If (Not (Me.ClassLevel Is Nothing)) Then
                    ' Hashing uses Type rather than Name, so localized display names cannot affect
                    ' lookups.
                    iClsLevel = Me.ClassLevel.Type.GetHashCode()
                End If

                Dim iTypeParticleSize As Integer
                iTypeParticleSize = Me.ParticleSize.TypeString.GetHashCode()

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Return an XOR of the of the constituent hash codes.
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                Return (iClsLevel Xor iTypeParticleSize)

            End Function  'GetHashCode


            Public Overloads Function Equals( _
             ByVal key As ConcentrationLimitTableKey) As Boolean

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   They are equal if the constituent classification levels
                '   and particle sizes are equal.
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                If Me.ClassLevel Is Nothing Then

                    ' A key with a Nothing class level is unequal to everything, including itself.
                    ' Entries stored with such a key could never be found.
                    Return False
                End If

                If Me.ClassLevel.Equals(key.ClassLevel) = False Then

                    Return False
                End If

                If Me.ParticleSize.Equals(key.ParticleSize) = False Then

                    Return False
                End If

                Return True

            End Function  'Equals

            Public Overrides Function Equals(ByVal obj As Object) As Boolean

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Validate the argument. There will only be a match if 
                '   it is not Nothing, and it is an instance of 
                '   ConcentrationLimitTableKey.
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                If obj Is Nothing Then

                    Return False
                End If

                If (TypeOf (obj) Is ConcentrationLimitTableKey) = False Then

                    Return False
                End If

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Determine if the arguments represent the same key.
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                Return Me.Equals(CType(obj, ConcentrationLimitTableKey))

            End Function  'Equals

        End Class


        ''' <summary>
        ''' Holds one stored limit together with the class and size it belongs to.
        ''' </summary>
        Friend Structure ConcentrationLimitTableEntry


            Public ReadOnly ClassLevel As ClassLevel

            Public ReadOnly ParticleSize As DataType

            Public ReadOnly ConcentrationLimit As Double


            Public Sub New( _
             ByVal clsLevel As ClassLevel, _
             ByVal typeParticleSize As DataType, ByVal dLimit As Double)

                Me.ClassLevel = clsLevel
                Me.ParticleSize = typeParticleSize
                Me.ConcentrationLimit = dLimit

            End Sub

        End Structure


        Public Sub New()
            MyBase.New()

            ' An initial capacity of 32 covers the 31 entries the British 5295 rules add, without
            ' growing.
            m_hashLimits = New System.Collections.Hashtable(32)
            ' Per cubic foot is only the default. Callers whose limits use other units must set
            ' Units.
            m_unitsLimits = Global.DortaTra.DataStructures.DataSets.UnitTypes.ParticlesPerCubicFoot

        End Sub


    End Class
End Namespace
