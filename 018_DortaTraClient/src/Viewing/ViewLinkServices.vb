' Holds the shared collection of view links and publishes its changes as shared events with a
' Nothing sender. Additions and removals are forwarded from the collection's own events,
' modifications are raised by Update, and invocations are raised by InvokeLink. Other code can
' veto showing a link by handling QueryCanInvokeLink, which CanInvokeLink raises.
Imports DortaTra.Client.Viewing

Namespace Viewing

''' --------------------------------------------------------------------------------
''' <summary>
''' Provides services for the Execution of Links to Forms
''' </summary>
''' --------------------------------------------------------------------------------
Public Class ViewLinkServices

  Private Sub New()
  End Sub

  Private Shared WithEvents m_colLinks As New ViewLinkCollection()

#Region "Events"

  Public Shared Event AddedLink As EventHandler(Of EventArgsViewLink)
  Public Shared Event ModifiedLink As EventHandler(Of EventArgsViewLink)
  Public Shared Event RemovedLink As EventHandler(Of EventArgsViewLink)
  Public Shared Event InvokedLink As EventHandler(Of EventArgsViewLink)
  Public Shared Event QueryCanInvokeLink As EventHandler(Of EventArgsViewLinkCanShow)

#End Region

#Region "Methods"

  ''' <summary>
  ''' Raises ModifiedLink only for a link the collection contains; otherwise it returns False and
  ''' nothing is raised.
  ''' </summary>
  Public Shared Function Update(lnkView As ViewLink) As Boolean

    If (m_colLinks Is Nothing OrElse lnkView Is Nothing) Then
      Return False
    End If

    If m_colLinks.Contains(lnkView) = False Then
      Return False
    End If

    RaiseEvent ModifiedLink(Nothing, New EventArgsViewLink(lnkView))

    Return True

  End Function

  Public Shared ReadOnly Property Items As ViewLinkCollection
    Get
      Return m_colLinks
    End Get
  End Property

  Public Shared Sub InvokeLink(lnkView As ViewLink)

    If lnkView Is Nothing Then
      Return
    End If

    If (m_colLinks IsNot Nothing) Then
      ' The stored instance equal to the argument replaces it, so handlers receive the
      ' collection's own object; an unregistered link is passed on unchanged.
      Dim i As Integer = m_colLinks.IndexOf(lnkView)
      If (i >= 0) Then
        lnkView = m_colLinks(i)
      End If
    End If

    If lnkView.CanInvoke Then
      RaiseEvent InvokedLink(Nothing, New EventArgsViewLink(lnkView))
    End If

  End Sub

  Public Shared Function CanInvokeLink(lnkView As ViewLink) As Boolean

    If lnkView Is Nothing Then
      Return False
    End If

    ' The answer starts as True, and the value left after all handlers have run decides, so with
    ' no subscribers every non-null link may be shown.
    Dim eventargs As New EventArgsViewLinkCanShow(lnkView, True)

    RaiseEvent QueryCanInvokeLink(Nothing, eventargs)

    If eventargs.CanShow = False Then
      Return False
    End If

    Return True

  End Function

  Public Shared Function GetViewID(frmView As IFormView) As String

    If (frmView Is Nothing) Then
      Return String.Empty
    Else
      Return ViewLinkServices.GetViewID(frmView.Form.GetType)
    End If

  End Function

  ''' <summary>
  ''' The view ID is the full type name; the IFormView overload uses the type of that view's Form.
  ''' </summary>
  Public Shared Function GetViewID(typeOfFormView As Type) As String

    If (typeOfFormView Is Nothing) Then
      Return String.Empty
    Else
      Return typeOfFormView.FullName
    End If

  End Function

  Private Shared Sub m_colLinks_AddedItem(sender As Object, e As EventArgsViewLink) Handles m_colLinks.AddedItem
    RaiseEvent AddedLink(Nothing, e)
  End Sub

  Private Shared Sub m_colLinks_RemovedItem(sender As Object, e As EventArgsViewLink) Handles m_colLinks.RemovedItem
    RaiseEvent RemovedLink(Nothing, e)
  End Sub

#End Region

End Class

End Namespace
