' Holds the settings shared by a whole graph: its name, owner, visibility, label options and its
' time window, which is either rolling or fixed between a start and an end time. Each setter
' changes its field and raises WasModified only when the new value differs, so a caller can tell
' whether anything needs saving. The graph owns a GraphAxisCollection with a left and a right
' axis. The constructor seeds the left axis with hidden control lines, and setting GraphID pushes
' the new ID down to every control line. Clone returns a copy whose axes, data set lists and lines
' are separate objects from the original's.
Imports DortaTra.Database.DataSets

Namespace Graphs
    ''' <summary>
    ''' This class consists of options that are global to a
    ''' graph. Configurations that are local to a line within
    ''' the graph are stored within ConfigGraphLine.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ConfigGraph
        Inherits Global.DortaTra.Core.Config

#Region "Enumerations"
        'Enums handled within the types of lines they apply to, below
#End Region

#Region "Constants"
        ''' <summary>
        ''' Name lengths are in characters, and the Name setter truncates anything longer than
        ''' MaxNameLength.
        ''' </summary>
        Public Const MaxNameLength As Integer = 32
        Public Const MinNameLength As Integer = 1
        ''' <summary>
        ''' The RollingDuration setter raises any shorter span to MinRollingDuration.
        ''' </summary>
        Public Const MinRollingDurationSecs As Integer = 60
        Public Shared ReadOnly MinRollingDuration As New TimeSpan(0, 0, MinRollingDurationSecs) '1 minute; CDC-156
        Public Const MaxRollingDurationDays As Integer = 32
        Public Shared ReadOnly MaxRollingDuration As New TimeSpan(MaxRollingDurationDays, 0, 0, 0) '32 days; CDC-156
        Public Const MaxDataSets As Integer = 10
#End Region

#Region "Constructors"
        ''' <summary>
        ''' A new graph starts unsaved, with ID and owner of -1, private, labelled by location only,
        ''' and showing a rolling one-day window.
        ''' </summary>
        Public Sub New()
            m_iID = -1
            m_iOwnerID = -1
            m_bIsPublic = False
            m_sName = String.Empty
            m_bShowInstrument = False
            m_bShowLocation = True
            m_bShowChannel = False
            m_iDurationType = DurationType.Rolling
            m_dtStaticEndTime = DateTime.Now
            ' Seconds are dropped from the current time, e.g. 10:15:42.500 becomes 10:15:00.500.
            ' Fractions of a second are kept because only whole seconds are subtracted.
            m_dtStaticEndTime = m_dtStaticEndTime.Subtract( _
                New TimeSpan(0, 0, m_dtStaticEndTime.Second))
            ' The fixed window defaults to the day ending at that time, so it covers the same span
            ' as the one-day rolling default.
            m_dtStaticStartTime = m_dtStaticEndTime.Subtract( _
                New TimeSpan(1, 0, 0, 0)) 'default one day
            m_tsRollingDuration = TimeSpan.FromDays(1)

            'Default at least one left and one right-side internal axis config. LSS-10
            m_colAxisConfigs = New GraphAxisCollection(New ConfigGraphAxis(AxisPosition.Left), _
                New ConfigGraphAxis(AxisPosition.Right))

            ' Only the left axis gets control lines, and the right axis starts with an empty line
            ' collection.
            If m_colAxisConfigs IsNot Nothing Then
                ' The left axis is found by its Position, not by its slot, through the
                ' collection's default Item property.
                Dim cfgAxis As ConfigGraphAxis = m_colAxisConfigs(AxisPosition.Left)
                If cfgAxis IsNot Nothing AndAlso _
                    cfgAxis.ControlLines IsNot Nothing Then
                    Dim colCtrlLines As GraphLineCollection = cfgAxis.ControlLines
                    ' The five lines are added hidden, in the order alarm high, warning high,
                    ' target, warning low, alarm low. Each keeps the ConfigGraphLine defaults of
                    ' value 0, width 4 and a solid style.
                    Dim cfgCtrlLine As ConfigGraphLine = New ConfigGraphLine
                    If cfgCtrlLine IsNot Nothing Then
                        cfgCtrlLine.Visible = False
                        cfgCtrlLine.LineType = ControlLineType.AlarmHigh
                        colCtrlLines.Add(cfgCtrlLine)
                    End If
                    cfgCtrlLine = New ConfigGraphLine
                    If cfgCtrlLine IsNot Nothing Then
                        cfgCtrlLine.Visible = False
                        cfgCtrlLine.LineType = ControlLineType.WarnHigh
                        colCtrlLines.Add(cfgCtrlLine)
                    End If
                    cfgCtrlLine = New ConfigGraphLine
                    If cfgCtrlLine IsNot Nothing Then
                        cfgCtrlLine.Visible = False
                        cfgCtrlLine.LineType = ControlLineType.Target
                        colCtrlLines.Add(cfgCtrlLine)
                    End If
                    cfgCtrlLine = New ConfigGraphLine
                    If cfgCtrlLine IsNot Nothing Then
                        cfgCtrlLine.Visible = False
                        cfgCtrlLine.LineType = ControlLineType.WarnLow
                        colCtrlLines.Add(cfgCtrlLine)
                    End If
                    cfgCtrlLine = New ConfigGraphLine
                    If cfgCtrlLine IsNot Nothing Then
                        cfgCtrlLine.Visible = False
                        cfgCtrlLine.LineType = ControlLineType.AlarmLow
                        colCtrlLines.Add(cfgCtrlLine)
                    End If
                    colCtrlLines = Nothing
                End If
            End If
        End Sub
#End Region

#Region "Public Instance Methods"
        ''' <summary>
        ''' The base copy is taken first and its axis collection is then replaced, so editing the
        ''' clone's axes, data set lists or control lines does not touch this graph.
        ''' </summary>
        Public Overrides Function Clone() As Object
            Dim cfgGraph As ConfigGraph = DirectCast(MyBase.Clone, ConfigGraph)

            If cfgGraph Is Nothing Then Return Nothing

            'Deep copy of the internal axis collection. LSS-10.
            If Me.m_colAxisConfigs IsNot Nothing Then
                ' The collection is replaced only when this graph has one; otherwise the clone
                ' keeps whatever the base copy gave it.
                cfgGraph.m_colAxisConfigs = DirectCast(Me.m_colAxisConfigs.Clone, GraphAxisCollection)
            End If

            Return cfgGraph
        End Function
#End Region

#Region "Properties"
        Public Property GraphID() As Integer
            Get
                Return m_iID
            End Get
            Set(ByVal value As Integer)
                ' Assigning the same ID does nothing. A new ID marks the graph modified and is
                ' copied to every control line on every axis, which in turn marks each changed
                ' line modified.
                If value <> m_iID Then
                    m_iID = value
                    WasModified = True

                    'LSS-10 Make sure these are consistent.
                    Dim cfgAxis As ConfigGraphAxis
                    ' Axes may hold Nothing entries, or axes without a control line collection,
                    ' hence the checks before descending.
                    For Each cfgAxis In Me.Axes
                        If cfgAxis IsNot Nothing AndAlso _
                            cfgAxis.ControlLines IsNot Nothing Then
                            For Each cfgLine As ConfigGraphLine In cfgAxis.ControlLines
                                If cfgLine IsNot Nothing Then
                                    cfgLine.GraphID = m_iID
                                End If
                            Next
                        End If
                    Next
                End If
            End Set
        End Property
        Private m_iID As Integer
        Public Property OwnerID() As Integer
            Get
                Return m_iOwnerID
            End Get
            Set(ByVal value As Integer)
                If value <> m_iOwnerID Then
                    m_iOwnerID = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_iOwnerID As Integer
        Public Property IsPublic() As Boolean
            Get
                Return m_bIsPublic
            End Get
            Set(ByVal value As Boolean)
                If value <> m_bIsPublic Then
                    m_bIsPublic = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_bIsPublic As Boolean
        Public Property Name() As String
            Get
                Return m_sName
            End Get
            Set(ByVal value As String)
                ' Null becomes empty, and longer names are cut to MaxNameLength, e.g. a
                ' 40-character name keeps its first 32 characters. The comparison below is
                ' case-sensitive, so a change of case alone counts as a modification.
                If value Is Nothing Then
                    'Try not to change the case of the name as entered.
                    value = String.Empty
                ElseIf value.Length > ConfigGraph.MaxNameLength Then
                    value = value.Substring(0, ConfigGraph.MaxNameLength)
                End If

                If m_sName.Equals(value) = False Then
                    m_sName = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_sName As String
        ''' <summary>
        ''' Returns Name, so the graph is displayed by its name wherever ToString is used.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
        Public Property ShowInstrument() As Boolean
            Get
                Return m_bShowInstrument
            End Get
            Set(ByVal value As Boolean)
                If value <> m_bShowInstrument Then
                    m_bShowInstrument = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_bShowInstrument As Boolean
        Public Property ShowLocation() As Boolean
            Get
                Return m_bShowLocation
            End Get
            Set(ByVal value As Boolean)
                If value <> m_bShowLocation Then
                    m_bShowLocation = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_bShowLocation As Boolean
        Public Property ShowChannel() As Boolean
            Get
                Return m_bShowChannel
            End Get
            Set(ByVal value As Boolean)
                If value <> m_bShowChannel Then
                    m_bShowChannel = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_bShowChannel As Boolean
        ''' <summary>
        ''' Changing the duration type leaves both the rolling span and the fixed start and end
        ''' untouched, so switching back restores the earlier settings.
        ''' </summary>
        Public Property DurationType() As DurationType
            Get
                Return m_iDurationType
            End Get
            Set(ByVal value As DurationType)
                If value <> m_iDurationType Then
                    m_iDurationType = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_iDurationType As DurationType
        Public Property StartTime() As DateTime
            Get
                Return m_dtStaticStartTime
            End Get
            Set(ByVal value As DateTime)
                If DateTime.Equals(m_dtStaticStartTime, value) = False Then
                    m_dtStaticStartTime = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_dtStaticStartTime As DateTime
        Public Property EndTime() As DateTime
            Get
                Return m_dtStaticEndTime
            End Get
            Set(ByVal value As DateTime)
                If DateTime.Equals(m_dtStaticEndTime, value) = False Then
                    m_dtStaticEndTime = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_dtStaticEndTime As DateTime
        Public Property RollingDuration() As TimeSpan
            Get
                Return m_tsRollingDuration
            End Get
            Set(ByVal value As TimeSpan)
                ' Spans under one minute, including zero or negative ones, are raised to one
                ' minute, e.g. 30 seconds is stored as 60 seconds.
                If TimeSpan.Compare(value, ConfigGraph.MinRollingDuration) < 0 Then
                    value = ConfigGraph.MinRollingDuration
                End If
                If TimeSpan.Equals(m_tsRollingDuration, value) = False Then
                    m_tsRollingDuration = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_tsRollingDuration As TimeSpan

        ''' <summary>
        ''' Returns the live collection, so callers edit the graph's own axis objects rather than
        ''' copies.
        ''' </summary>
        Public ReadOnly Property Axes() As GraphAxisCollection
            Get
                Return m_colAxisConfigs
            End Get
        End Property
        ''' <summary>
        ''' This collection stores two axis configuration 
        ''' classes. One for the primary axis and one for the
        ''' secondary. They must already have their local datasetlists
        ''' defined inside. This instance only maintains references
        ''' to these objects.
        ''' </summary>
        ''' <remarks></remarks>
        Private m_colAxisConfigs As GraphAxisCollection
#End Region

    End Class
End Namespace
