' Abstract base for a live status tied to one configuration. It holds the config and the last
' update time. Derived classes supply the message and colors, and they call OnUpdatedStatus to
' raise UpdatedStatus, which the status collections subscribe to.
Namespace Statuses
Public MustInherit Class CurrentStatus
  Public Event UpdatedStatus As EventHandler(Of EventArgs)

  Private m_cfgStatus As ConfigStatus
  ''' <summary>
  ''' Stays DateTime.MinValue until a subclass records a real update. It is protected so that
  ''' subclasses can set it.
  ''' </summary>
  Protected m_dtLastUpdate As DateTime
  Public ReadOnly Property Config() As ConfigStatus
    Get
      Config = m_cfgStatus
    End Get
  End Property
  Public ReadOnly Property Name() As String
    Get
      Name = m_cfgStatus.Name
    End Get
  End Property

  Public MustOverride ReadOnly Property StatusMessage() As String
  Public Overrides Function ToString() As String
    ' The text form is the subclass's current status message.
    Return Me.StatusMessage
  End Function
  Public MustOverride ReadOnly Property StatusColors() As StatusColors

  Public Sub New(ByVal cfgStatus As ConfigStatus)
    m_cfgStatus = cfgStatus
    m_dtLastUpdate = DateTime.MinValue
  End Sub

  Public ReadOnly Property LastUpdated() As DateTime
    Get
      Return m_dtLastUpdate
    End Get
  End Property

  Protected Overridable Sub OnUpdatedStatus()
    RaiseEvent UpdatedStatus(Me, EventArgs.Empty)
  End Sub
End Class
End Namespace
