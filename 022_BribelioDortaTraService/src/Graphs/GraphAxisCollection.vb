' Holds a graph's two axis configurations in a fixed two-slot array, left in slot 0 and right in
' slot 1, and exposes them as a read-only ICollection. Lookup goes by each axis's own Position
' rather than by slot. Enumeration, copying and synchronization pass straight through to the
' array, including any empty slots. Clone builds a new collection from clones of both axes.
Namespace Graphs
    ''' <summary>
    ''' Stores both axis configurations in the same array. 
    ''' </summary>
    Public Class GraphAxisCollection
        Implements ICollection, IEnumerable, ICloneable
#Region "Constructors"
        ''' <summary>
        ''' Stores axis configurations for the graph.
        ''' LSS-10 note: This class will actually store two
        ''' graphaxisconfigs, one internal to each ConfigGraph.
        ''' </summary>
        ''' <param name="cfgAxisLeft"></param>
        ''' <param name="cfgAxisRight"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal cfgAxisLeft As ConfigGraphAxis, ByVal cfgAxisRight As ConfigGraphAxis)
            ' Arguments are stored as given. Either may be Nothing, which leaves that slot empty.
            Try
                m_arrConfigs = New ConfigGraphAxis(1) {}
                m_arrConfigs(0) = cfgAxisLeft
                m_arrConfigs(1) = cfgAxisRight
            Catch ex As Exception
                Logging.DiagnosticServices.Log(ex)
            End Try
        End Sub
#End Region


#Region "ICloneable members"
        Public Function Clone() As Object Implements System.ICloneable.Clone
            ' Both a left and a right axis must be present, since each is looked up and cloned
            ' without a null check.
            Dim colClone As GraphAxisCollection = New GraphAxisCollection( _
                DirectCast(Me(AxisPosition.Left).Clone, ConfigGraphAxis), _
                DirectCast(Me(AxisPosition.Right).Clone, ConfigGraphAxis))
            Return colClone
        End Function
#End Region


#Region "Properties"
        ''' <summary>
        ''' Returns the first axis whose Position matches, or Nothing when none does. A collection
        ''' built with two left axes would therefore never return the second one.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal iAxisPosition As AxisPosition) As ConfigGraphAxis
            Get
                If m_arrConfigs IsNot Nothing Then
                    For Each cfgAxis As ConfigGraphAxis In m_arrConfigs
                        If cfgAxis IsNot Nothing AndAlso _
                            cfgAxis.Position = iAxisPosition Then
                            Return cfgAxis
                        End If
                    Next
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
            Get
                If m_arrConfigs Is Nothing Then
                    Return 0
                Else
                    ' Once constructed, this is always 2, even when a slot holds Nothing.
                    Return m_arrConfigs.GetLength(0)
                End If
            End Get
        End Property
#End Region

#Region "Public Instance Functions"
        Public Function Contains(ByVal iAxisPosition As AxisPosition) As Boolean
            ' True only when some axis reports the requested position.
            Return Me(iAxisPosition) IsNot Nothing
        End Function

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            ' Nothing is returned, rather than an empty enumerator, when the array is missing.
            If m_arrConfigs Is Nothing Then Return Nothing
            Return m_arrConfigs.GetEnumerator
        End Function

        Public Sub CopyTo(ByVal array As System.Array, ByVal iArrayIndex As Integer) Implements System.Collections.ICollection.CopyTo
            If m_arrConfigs Is Nothing Then Exit Sub

            m_arrConfigs.CopyTo(array, iArrayIndex)
        End Sub

        Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
            Get
                If m_arrConfigs Is Nothing Then Return False
                Return m_arrConfigs.IsSynchronized
            End Get
        End Property

        Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
            Get
                If m_arrConfigs Is Nothing Then Return Nothing
                Return m_arrConfigs.SyncRoot
            End Get
        End Property

#End Region

#Region "Private Instance Variables"
        ''' <summary>
        ''' Stores both axis configurations.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_arrConfigs() As ConfigGraphAxis
#End Region


    End Class
End Namespace
