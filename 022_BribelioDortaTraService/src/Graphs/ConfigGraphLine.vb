' Describes one control line on a graph, such as an alarm, warning or target level, with the axis
' it belongs to, its value, dash style, width and visibility. The parameterless constructor chains
' to the full one with defaults. Every setter updates its field and sets the inherited modified
' flag only when the value really changes. Name maps the line type to a display string, and Param1
' is a short text parameter capped at MaxParamLength.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Namespace Graphs
    ''' <summary>
    ''' Maintains configuration options for a single line in the
    ''' graph.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ConfigGraphLine
        Inherits Global.DortaTra.Core.Config

#Region "Constructors"
        ''' <summary>
        ''' The defaults are no ID or graph (-1), visible, left axis, alarm-high type, solid dash,
        ''' width 4, value 0 and an empty parameter. ConfigGraph's constructor relies on these and
        ''' then hides each line and sets its type.
        ''' </summary>
        Public Sub New()
            'set constructor with default values
            Me.New(-1, _
                -1, _
                True, _
                AxisPosition.Left, _
                ControlLineType.AlarmHigh, _
                System.Drawing.Drawing2D.DashStyle.Solid, _
                4, _
                0, _
                String.Empty)
        End Sub
        ''' <summary>
        ''' Values are stored directly, bypassing the property setters, so neither the modified flag
        ''' nor Param1's truncation and null handling apply here.
        ''' </summary>
        Public Sub New( _
            ByVal iGraphLineID As Integer, _
            ByVal iGraphID As Integer, _
            ByVal bEnable As Boolean, _
            ByVal iAxis As AxisPosition, _
            ByVal iType As ControlLineType, _
            ByVal iLineStyle As DashStyle, _
            ByVal iLineWidth As Integer, _
            ByVal dLineValue As Double, _
            ByVal sParam1 As String)
            m_iID = iGraphLineID
            m_iGraphID = iGraphID
            m_bEnable = bEnable
            m_iAxis = iAxis
            m_iType = iType 'The type of graph line it is, alarm, warning, target, etc.
            m_iLineStyle = iLineStyle
            m_iLineWidth = iLineWidth
            m_dLineValue = dLineValue
            m_sParam1 = sParam1 'The name of the instrument channel
        End Sub
#End Region

#Region "Properties"
        Public Property ID() As Integer
            Get
                Return m_iID
            End Get
            Set(ByVal value As Integer)
                ' Equal values leave m_bWasModified untouched, so reassigning identical values
                ' does not make the line look edited.
                If value <> m_iID Then
                    m_iID = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_iID As Integer
        Public Property GraphID() As Integer
            Get
                Return m_iGraphID
            End Get
            Set(ByVal value As Integer)
                ' GraphID is also written by ConfigGraph.GraphID, which keeps every control line
                ' pointing at its owning graph.
                If value <> m_iGraphID Then
                    m_iGraphID = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_iGraphID As Integer
        Public Property Visible() As Boolean
            Get
                Return m_bEnable
            End Get
            Set(ByVal value As Boolean)
                If value <> m_bEnable Then
                    m_bEnable = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_bEnable As Boolean
        Public Property Axis() As AxisPosition
            Get
                Return m_iAxis
            End Get
            Set(ByVal value As AxisPosition)
                ' Axis only records which side the line belongs to. Changing it does not move the
                ' line between the axis collections that hold it.
                If value <> m_iAxis Then
                    m_iAxis = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_iAxis As AxisPosition
        Public Property LineType() As ControlLineType
            Get
                Return m_iType
            End Get
            Set(ByVal value As ControlLineType)
                If value <> m_iType Then
                    m_iType = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' The type of line, one of the predefined line types.
        ''' </summary>
        ''' <remarks></remarks>
        Dim m_iType As ControlLineType
        ''' <summary>
        ''' The name, for one of the predefined line types.
        ''' </summary>
        ''' <remarks></remarks>
        Public ReadOnly Property Name() As String
            Get
                ' Types outside the five predefined ones give an empty name rather than an error.
                Select Case m_iType
                    Case ControlLineType.AlarmHigh
                        Return Global.DortaTra.Core.Strings.GraphLineTypeAlarmHigh
                    Case ControlLineType.WarnHigh
                        Return Global.DortaTra.Core.Strings.GraphLineTypeWarningHigh
                    Case ControlLineType.Target
                        Return Global.DortaTra.Core.Strings.GraphLineTypeTarget
                    Case ControlLineType.WarnLow
                        Return Global.DortaTra.Core.Strings.GraphLineTypeWarningLow
                    Case ControlLineType.AlarmLow
                        Return Global.DortaTra.Core.Strings.GraphLineTypeAlarmLow
                    Case Else
                        Return String.Empty
                End Select
            End Get
        End Property

        Public Property LineStyle() As DashStyle
            Get
                Return m_iLineStyle
            End Get
            Set(ByVal value As DashStyle)
                If Not m_iLineStyle = value Then
                    m_iLineStyle = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_iLineStyle As DashStyle
        Public Property LineWidth() As Integer
            Get
                Return m_iLineWidth
            End Get
            Set(ByVal value As Integer)
                If Not m_iLineWidth = value Then
                    m_iLineWidth = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_iLineWidth As Integer
        Public Property LineValue() As Double
            Get
                Return m_dLineValue
            End Get
            Set(ByVal value As Double)
                ' This is an exact floating-point comparison, so any difference, however small,
                ' counts as a change.
                If value <> m_dLineValue Then
                    m_dLineValue = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' The value at which this line shows up on the graph.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_dLineValue As Double

        ''' <summary>
        ''' Caps Param1 in characters, and the setter truncates longer text to this length.
        ''' </summary>
        Public Const MaxParamLength As Integer = 32
        ''' <summary>
        ''' Do no anticipate this to be used very much, so setting
        ''' MaxParamLength to 32. If more space is needed later,
        ''' then refer to ALTER TABLE MODIFY in the Help file.
        ''' If the need is found, then add to the upgrade path.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property Param1() As String
            Get
                Return m_sParam1
            End Get
            Set(ByVal value As String)
                ' Null becomes empty, and text over 32 characters keeps only its first 32, e.g. a
                ' 40-character channel name loses its last 8. String.Equals treats a null field
                ' and a new empty value as different, so that first assignment flags a change.
                If value Is Nothing Then
                    value = String.Empty
                ElseIf value.Length > ConfigGraphLine.MaxParamLength Then
                    value = value.Substring(0, ConfigGraphLine.MaxParamLength)
                End If
                If String.Equals(m_sParam1, value) = False Then
                    m_sParam1 = value
                    m_bWasModified = True
                End If
            End Set
        End Property
        Private m_sParam1 As String

#End Region

#Region "Constants"
        ''' <summary>
        ''' These are the width bounds for LineWidth, and the default width of 4 falls inside them.
        ''' </summary>
        Public Const MinLineWidth As Integer = 1
        Public Const MaxLineWidth As Integer = 6
#End Region

    End Class
End Namespace
