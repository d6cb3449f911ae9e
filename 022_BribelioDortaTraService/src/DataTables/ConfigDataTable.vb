Imports DortaTra.Database.DataSets

Namespace DataTables
    ''' <summary>
    ''' The options of one data table: its owner, name, shown columns, time span and the list of
    ''' data sets it shows. Stored in the data_table table by DataTableServices.
    ''' </summary>
    Public Class ConfigDataTable
        Inherits Global.DortaTra.Core.Config

#Region "Constants"
        ''' <summary>
        ''' The name column holds at most 32 characters.
        ''' </summary>
        Public Const MaxNameLength As Integer = 32
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Defaults to a rolling one-day table showing the location, with an empty data set list.
        ''' </summary>
        Public Sub New()
            ' Both IDs start at -1 and stay there until DataTableID and OwnerID are assigned.
            m_iID = -1
            m_iOwnerID = -1
            m_bIsPublic = False
            m_sName = String.Empty
            m_bShowInstrument = False
            m_bShowLocation = True
            m_bShowChannel = False
            m_iDurationType = DurationType.Rolling
            ' The static window is built from the current local time.
            m_dtStaticEndTime = DateTime.Now
            ' Subtracting only the Second component leaves any milliseconds in place, so
            ' 14:07:09.637 becomes 14:07:00.637.
            m_dtStaticEndTime = m_dtStaticEndTime.Subtract(New TimeSpan(0, 0, m_dtStaticEndTime.Second))
            ' The start is one whole day before that end, so an end of 5 March 14:07 gives a start
            ' of 4 March 14:07.
            m_dtStaticStartTime = m_dtStaticEndTime.Subtract(New TimeSpan(1, 0, 0, 0))
            ' Both the static window above and this rolling span are filled, whichever
            ' DurationType is later chosen.
            m_tsRollingDuration = TimeSpan.FromDays(1)
            ' An empty list is set here, and the DataSetList setter ignores Nothing, so a new
            ' table's DataSetList getter returns a list, not Nothing.
            m_cfgDataSetList = New ConfigDataSetList
        End Sub
#End Region

#Region "Public Instance Methods"
        ''' <summary>
        ''' Copies the data set list too, so a clone kept before an edit still holds the old list.
        ''' </summary>
        Public Overrides Function Clone() As Object
            ' The base class makes the copy; DirectCast passes a Nothing result through unchanged.
            Dim cfgTable As ConfigDataTable = DirectCast(MyBase.Clone, ConfigDataTable)
            If cfgTable Is Nothing Then Return Nothing
            ' Without this step the clone and the original would hold the same list object, and an
            ' edit to one would show in the other.
            If Me.m_cfgDataSetList IsNot Nothing Then
                cfgTable.m_cfgDataSetList = DirectCast(Me.m_cfgDataSetList.Clone, ConfigDataSetList)
            End If
            Return cfgTable
        End Function

        ''' <summary>
        ''' The result is never Nothing, because the constructor and the Name setter store
        ''' String.Empty in place of Nothing.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Name
        End Function
#End Region

#Region "Properties"
        Public Property DataTableID() As Integer
            Get
                Return m_iID
            End Get
            Set(ByVal value As Integer)
                ' The field changes and WasModified is set only for a different value, so
                ' assigning the current value leaves the flag as it was. The other scalar setters
                ' below follow the same pattern.
                If value <> m_iID Then
                    m_iID = value
                    WasModified = True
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
                ' Nothing is stored as an empty string; a 40-character name keeps only its first
                ' 32 characters.
                If value Is Nothing Then
                    value = String.Empty
                ElseIf value.Length > ConfigDataTable.MaxNameLength Then
                    value = value.Substring(0, ConfigDataTable.MaxNameLength)
                End If
                ' String.Equals is ordinal and case-sensitive, so renaming "abc" to "ABC" counts
                ' as a change.
                If m_sName.Equals(value) = False Then
                    m_sName = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_sName As String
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
                ' DateTime.Equals compares ticks only, so a value that differs only in Kind is
                ' neither stored nor marked as a change.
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
                ' As with StartTime, only a difference in ticks replaces the stored end time.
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
                ' TimeSpan.Equals compares ticks, so one day and 24 hours count as the same value.
                If TimeSpan.Equals(m_tsRollingDuration, value) = False Then
                    m_tsRollingDuration = value
                    WasModified = True
                End If
            End Set
        End Property
        Private m_tsRollingDuration As TimeSpan
        ''' <summary>
        ''' The data sets shown as columns. Nothing is ignored; a different ListID marks the table
        ''' modified.
        ''' </summary>
        Public Property DataSetList() As ConfigDataSetList
            Get
                Return m_cfgDataSetList
            End Get
            Set(ByVal value As ConfigDataSetList)
                ' A non-Nothing list is always stored, but WasModified is set only when the ListID
                ' differs. Replacing list 4 with another object whose ListID is also 4 is not
                ' flagged, and edits made inside the list are not tracked here.
                If value IsNot Nothing Then
                    If (m_cfgDataSetList Is Nothing) OrElse (value.ListID <> m_cfgDataSetList.ListID) Then
                        WasModified = True
                    End If
                    m_cfgDataSetList = value
                End If
            End Set
        End Property
        Private m_cfgDataSetList As ConfigDataSetList
#End Region

    End Class
End Namespace
