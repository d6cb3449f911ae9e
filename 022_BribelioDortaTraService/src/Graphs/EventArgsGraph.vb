' Event argument that carries one ConfigGraph to handlers. The graph is set once in the
' constructor and exposed read-only through Graph.
Namespace Graphs
    Public Class EventArgsGraph
        Inherits System.EventArgs

#Region "Constructors"
        Public Sub New(ByVal cfgGraph As ConfigGraph)
            m_cfgGraph = cfgGraph
        End Sub
#End Region

#Region "Properties"
        Public ReadOnly Property Graph() As ConfigGraph
            Get
                Return m_cfgGraph
            End Get
        End Property
        Private m_cfgGraph As ConfigGraph
#End Region

    End Class
End Namespace
