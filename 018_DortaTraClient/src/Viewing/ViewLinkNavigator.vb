' Keeps browser-style back and forward histories of view links around a current link, each held in
' a fixed deque sized ten with the most recent entry at the front. Assigning CurrentLink pushes
' the old current link onto the back history and empties the forward history. GoBack and GoForward
' pop and invoke a stored link, then move the current link onto the opposite history. A flag set
' during those invokes makes CurrentLink ignore any assignment that arrives while a stored link is
' being invoked.
Imports DortaTra.Client.Viewing


Namespace Viewing


''' -------------------------------------------------------------------------------
''' <summary>
''' Behaves in the same manner as a WEB browser in that it tracks the history
''' of view links, and provides the ability to go to a specific link, while storing
''' the history link.
''' </summary>
''' -------------------------------------------------------------------------------
Public Class ViewLinkNavigator

  ''' <summary>
  ''' Initializes a new instance of the ViewLinkNavigator class.
  ''' </summary>
  Public Sub New()

  End Sub

#Region "Members used for Navigation"

  Private m_lnkCurrent As ViewLink = Nothing
  Private m_qBackLinks As New FixedDeque(MaxBackLinks)
  Private m_qForwardLinks As New FixedDeque(MaxForwardLinks)

  Private m_bIsInvokingLink As Boolean = False

#End Region

#Region "Methods/Properties - Control Implementation specific"

  Public Sub Clear()
    If (m_qBackLinks IsNot Nothing) Then
      m_qBackLinks.Clear()
    End If

    If (m_qForwardLinks IsNot Nothing) Then
      m_qForwardLinks.Clear()
    End If
  End Sub

  Public Property CurrentLink As ViewLink
    Get
      Return m_lnkCurrent
    End Get
    Set(value As ViewLink)

      If (value Is Nothing) Then
        Return
      End If

      ' Reassigning the link that is already current leaves both histories unchanged.
      If (value.Equals(m_lnkCurrent)) Then
        Return
      End If

      If (m_bIsInvokingLink) Then
        Return
      End If

      ' Example: after visiting A, B and C, the back history is B then A and C is current;
      ' assigning D pushes C in front, giving C, B, A, and empties the forward history.
      Me.PushBack(m_lnkCurrent)

      If m_qForwardLinks IsNot Nothing Then
        m_qForwardLinks.Clear()
      End If

      m_lnkCurrent = value

    End Set
  End Property

  Public Function GoBack() As Boolean

    If m_qBackLinks Is Nothing Then
      Return False
    End If

    If m_bIsInvokingLink Then
      Return False
    End If

    Dim lnkBack As ViewLink = Nothing
    ' Null entries are popped and skipped; the first non-null link that cannot be invoked ends the
    ' call with False, and that entry stays removed from the history.
    Do While (m_qBackLinks.Count > 0)
      lnkBack = CType(m_qBackLinks.PopFront, ViewLink)
      If (lnkBack IsNot Nothing) Then
        If (lnkBack.CanInvoke) Then
          m_bIsInvokingLink = True
          lnkBack.Invoke()
          m_bIsInvokingLink = False
          Exit Do
        Else
          Return False
        End If
      End If
    Loop

    If lnkBack Is Nothing Then
      Return False
    End If

    ' Continuing the example, GoBack from D invokes C, pushes D onto the forward history and makes
    ' C current; GoForward then reverses this.
    Me.PushForward(m_lnkCurrent)

    m_lnkCurrent = lnkBack

    Return True

  End Function

  Public Function GoForward() As Boolean

    If (m_qForwardLinks Is Nothing) Then
      Return False
    End If

    If (m_bIsInvokingLink) Then
      Return False
    End If

    Dim lnkForward As ViewLink = Nothing
    Do While (m_qForwardLinks.Count > 0)
      lnkForward = CType(m_qForwardLinks.PopFront, ViewLink)
      If (lnkForward IsNot Nothing) Then
        If (lnkForward.CanInvoke) Then
          m_bIsInvokingLink = True
          lnkForward.Invoke()
          m_bIsInvokingLink = False
          Exit Do
        Else
          Return False
        End If
      End If
    Loop

    If (lnkForward Is Nothing) Then
      Return False
    End If

    Me.PushBack(m_lnkCurrent)

    m_lnkCurrent = lnkForward

    Return True

  End Function

  Public ReadOnly Property BackLinks As System.Collections.ICollection
    Get
      Return m_qBackLinks
    End Get
  End Property

  Public ReadOnly Property ForwardLinks As System.Collections.ICollection
    Get
      Return m_qForwardLinks
    End Get
  End Property


  ''' -----------------------------------------------------------------------
  ''' <summary>
  ''' Returns true when the ViewLinkNavigator is in the process 
  ''' of activating one of the links stored in the forward or back
  ''' queues.
  ''' </summary>
  ''' -----------------------------------------------------------------------
  Public ReadOnly Property IsInvokingLink() As Boolean
    Get
      Return m_bIsInvokingLink
    End Get
  End Property

#End Region

#Region "Members - Implemented Private Implementation"

  Private Function PushBack(lnkView As ViewLink) As Boolean

    If (m_qBackLinks Is Nothing) Then
      Return False
    End If

    If (lnkView Is Nothing) Then
      Return False
    End If

    ' Only the front entry is compared, so the same link pushed twice in a row is stored once,
    ' while repeats further back are allowed.
    If (lnkView.Equals(m_qBackLinks.PeekFront)) Then
      Return False
    Else
      m_qBackLinks.PushFront(lnkView)
      Return True
    End If

  End Function

  Private Function PushForward(lnkView As ViewLink) As Boolean

    If (m_qForwardLinks Is Nothing) Then
      Return False
    End If

    If (lnkView Is Nothing) Then
      Return False
    End If

    If (lnkView.Equals(m_qForwardLinks.PeekFront)) Then
      Return False
    Else
      m_qForwardLinks.PushFront(lnkView)
      Return True
    End If

  End Function

  Public Const MaxBackLinks As Integer = 10
  Public Const MaxForwardLinks As Integer = 10

#End Region

End Class

End Namespace
