' Event data carrying the composite status that was added, removed or changed. The constructor
' rejects Nothing, so Status is never Nothing.
Namespace Statuses
Public Class EventArgsCurrentCompositeStateStatus(Of T As CurrentCompositeStateStatus)
  Inherits EventArgs
  Public Sub New(ByVal status As T)
    If status Is Nothing Then Throw New ArgumentNullException("status")

    m_status = status
  End Sub

  Private m_status As T
  Public ReadOnly Property Status() As T
    Get
      Return m_status
    End Get
  End Property
End Class
End Namespace
