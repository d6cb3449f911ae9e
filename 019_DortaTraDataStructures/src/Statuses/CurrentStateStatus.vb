' Tracks one configured state as active or inactive and derives its colors and message from that
' flag. Update changes the flag and timestamp only on a real transition, then raises the base
' class's UpdatedStatus event.
Namespace Statuses
Public Class CurrentStateStatus
  Inherits CurrentStatus
  Public Sub New(ByVal cfgStatus As ConfigStatus)
    MyBase.New(cfgStatus)
  End Sub

  ''' <summary>
  ''' A new status starts inactive. It shows empty colors and the inactive message until
  ''' Update(True) is called.
  ''' </summary>
  Private m_bIsActive As Boolean = False

  Public ReadOnly Property ActiveStateColors() As StatusColors
    Get
      Return Me.Config.StateType.StatusColors
    End Get
  End Property
  Public ReadOnly Property InactiveStateColors() As StatusColors
    Get
      Return DortaTra.DataStructures.Statuses.StatusColors.Empty
    End Get
  End Property

  Public Overrides ReadOnly Property StatusColors() As DortaTra.DataStructures.Statuses.StatusColors
    Get
      If m_bIsActive Then
        Return ActiveStateColors
      Else
        Return InactiveStateColors
      End If
    End Get
  End Property

  Public Overrides ReadOnly Property StatusMessage() As String
    Get
      If m_bIsActive Then
        Return DortaTra.Core.Strings.StateIsActive
      Else
        Return DortaTra.Core.Strings.StateIsInactive
      End If
    End Get
  End Property

  Public Function IsActive() As Boolean
    Return m_bIsActive
  End Function
  Public Function IsInactive() As Boolean
    Return Not Me.IsActive()
  End Function

  Public Sub Update(ByVal bIsStateActive As Boolean)
    ' Stamps the change with the current local time.
    Update(bIsStateActive, DateTime.Now)
  End Sub
  Public Sub Update(ByVal bIsStateActive As Boolean, _
                    ByVal dtUpdateTime As DateTime)
    ' Repeating the current value does nothing: no timestamp change and no event. For example,
    ' Update(True) called twice raises one event, and LastUpdated keeps the time of the first
    ' call.
    If bIsStateActive <> m_bIsActive Then
      m_bIsActive = bIsStateActive
      m_dtLastUpdate = dtUpdateTime
      Me.OnUpdatedStatus()
    End If
  End Sub
End Class
End Namespace
