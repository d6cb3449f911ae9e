Namespace Graphs
    ''' <summary>
    ''' This class consists of settings that are
    ''' local options to one axis of the graph.
    '''
    ''' Many of the features within this file will be
    ''' disabled, but stored in the configuration table
    ''' on the database. The enhancement will be added
    ''' later. CDC-180
    ''' </summary>
    Public Class ConfigGraphAxis
        Inherits Global.DortaTra.Core.Config
        ''' <summary>
        ''' The position is fixed here and has no setter. A new axis is linear, with an empty data
        ''' set list and no control lines.
        ''' </summary>
        Public Sub New(ByVal iAxis As AxisPosition)
            m_iAxisPosition = iAxis
            m_iScale = AxisScale.Linear
            m_cfgDataSetList = New Global.DortaTra.Database.DataSets.ConfigDataSetList
            m_colLines = New GraphLineCollection
        End Sub
        ''' <summary>
        ''' Copies the data set list and each control line. Nothing entries are dropped, so the
        ''' clone can hold fewer lines.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim cfgGraphAxis As ConfigGraphAxis = DirectCast( _
                MyBase.Clone, ConfigGraphAxis)

            If cfgGraphAxis Is Nothing Then Return Nothing

            cfgGraphAxis.DataSetList = DirectCast( _
                Me.DataSetList.Clone, Global.DortaTra.Database.DataSets.ConfigDataSetList)

            Dim cfgLineClone As ConfigGraphLine
            Dim colLineClone As GraphLineCollection
            cfgGraphAxis.m_colLines = New GraphLineCollection
            colLineClone = cfgGraphAxis.m_colLines
            If (Me.m_colLines IsNot Nothing) AndAlso (colLineClone IsNot Nothing) Then
                For Each cfgLine As ConfigGraphLine In Me.m_colLines
                    If cfgLine IsNot Nothing Then
                        cfgLineClone = DirectCast(cfgLine.Clone, ConfigGraphLine)
                        colLineClone.Add(cfgLineClone)
                    End If
                Next
            End If
            Return cfgGraphAxis
        End Function

        Public ReadOnly Property Position() As AxisPosition
            Get
                Return m_iAxisPosition
            End Get
        End Property
        ''' <summary>
        ''' The axis on which this collection of datasets 
        ''' is plotted (left or right). Once stores, this value 
        ''' should never be changed on a given instance of this class.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_iAxisPosition As AxisPosition
        ''' <summary>
        ''' Changing the scale leaves WasModified as it was.
        ''' </summary>
        Public Property Scale() As AxisScale
            Get
                Return m_iScale
            End Get
            Set(ByVal value As AxisScale)
                m_iScale = value
            End Set
        End Property
        ''' <summary>
        ''' The scale used to display points on
        ''' this axis.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_iScale As AxisScale
        Public Property DataSetList() As Global.DortaTra.Database.DataSets.ConfigDataSetList
            Get
                Return m_cfgDataSetList
            End Get
            Set(ByVal value As Global.DortaTra.Database.DataSets.ConfigDataSetList)
                ' Nothing is ignored. Only a first assignment or a different ListID marks the axis
                ' modified, so a new object with the same ListID replaces the reference silently.
                If value IsNot Nothing Then
                    If m_cfgDataSetList Is Nothing Then
                        WasModified = True
                    ElseIf value.ListID <> m_cfgDataSetList.ListID Then
                        WasModified = True
                    End If
                    If value IsNot m_cfgDataSetList Then
                        m_cfgDataSetList = value
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' A collection of datasets (with data) plottable 
        ''' on this axis. The actual data is maintained in  
        ''' the database on the measurement data table.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private m_cfgDataSetList As Global.DortaTra.Database.DataSets.ConfigDataSetList

        ''' <summary>
        ''' Live collection; lines added here belong to this axis regardless of their own Axis
        ''' value.
        ''' </summary>
        Public ReadOnly Property ControlLines() As GraphLineCollection
            Get
                Return m_colLines
            End Get
        End Property
        ''' <summary>
        ''' CDC-417 Control lines (like alarm levels) can exist
        ''' on one or both axes.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_colLines As GraphLineCollection
    End Class
End Namespace
