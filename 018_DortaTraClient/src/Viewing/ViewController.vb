' Wraps one form view as a controller that other code asks to show, hide or query by passing
' ViewLink objects, and that turns commands and visibility changes into events. Whether a link
' belongs here is decided only by comparing its ViewID with the ID derived from the wrapped form
' view, so every query method first goes through IsMyLink. Showing and hiding act directly on the
' form's Visible flag.
Namespace Viewing

    Public Class ViewController

        ''' <summary>
        ''' May be Nothing; then ViewID is empty and the show and visibility methods report False.
        ''' </summary>
        Private m_frmView As IFormView

        Public Sub New(frmView As IFormView)
            m_frmView = frmView
        End Sub

        ''' <summary>
        ''' Recomputed through ViewLinkServices on every read rather than cached.
        ''' </summary>
        Public ReadOnly Property ViewID As String
            Get
                If (m_frmView Is Nothing) Then
                    Return String.Empty
                Else
                    Return Viewing.ViewLinkServices.GetViewID(m_frmView)
                End If
            End Get
        End Property

        Public Sub SendCommand(iCommand As ViewCommandType)
            ' Command values not listed here are ignored without raising any event.
            Select Case iCommand
                Case ViewCommandType.New
                    RaiseEvent CommandNew(Me, EventArgs.Empty)
                Case ViewCommandType.Setup
                    RaiseEvent CommandSetup(Me, EventArgs.Empty)
                Case ViewCommandType.Delete
                    RaiseEvent CommandDelete(Me, EventArgs.Empty)
                Case ViewCommandType.SaveAs
                    RaiseEvent CommandSaveAs(Me, EventArgs.Empty)
                Case ViewCommandType.Print
                    RaiseEvent CommandPrint(Me, EventArgs.Empty)
                Case ViewCommandType.PrintPreview
                    RaiseEvent CommandPrintPreview(Me, EventArgs.Empty)
            End Select
        End Sub

        Public Function CanShowView(lnkView As ViewLink) As Boolean
            If (IsMyLink(lnkView) = False) Then
                Return False
            End If

            ' Handlers of QueryCanShowView can veto; the answer is whatever CanShow holds after
            ' all of them have run. This method does not check for a missing form view, so with
            ' none the empty ViewID can still match a link whose ID is empty.
            Dim args As New EventArgsViewLinkCanShow(lnkView, True)
            RaiseEvent QueryCanShowView(Me, args)

            Return args.CanShow
        End Function

        Public Function ShowView(lnkView As ViewLink) As Boolean
            ' Validate form view
            If (m_frmView Is Nothing) Then
                Return False
            End If

            ' Validate link view ID
            If (IsMyLink(lnkView) = False) Then
                Return False
            End If

            ' ShowedView is raised on every successful call, even when the form was already
            ' visible.
            m_frmView.Form.Visible = True

            RaiseEvent ShowedView(Me, New EventArgsViewLink(lnkView))

            Return True
        End Function

        Public Sub HideView()
            If (m_frmView Is Nothing = False) Then
                ' Unlike ShowView, HidView fires only when visibility actually changes.
                If (m_frmView.Form.Visible) Then
                    m_frmView.Form.Visible = False
                    RaiseEvent HidView(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        Public Function IsViewShown(lnkView As ViewLink) As Boolean
            If (m_frmView Is Nothing = False) Then
                If (IsMyLink(lnkView) = False) Then
                    Return False
                End If
                Return m_frmView.Form.Visible()
            End If

            Return False
        End Function

        Public Function IsMyLink(lnkView As ViewLink) As Boolean
            If (lnkView Is Nothing = True) Then
                Return False
            End If

            ' Only the view ID is compared; the link's arguments, name and parent play no part, so
            ' links to the same view with different arguments all belong to this controller.
            If (lnkView.ViewID <> Me.ViewID) Then
                Return False
            End If

            Return True
        End Function

        Public Event QueryCanShowView As EventHandler(Of EventArgsViewLinkCanShow)
        Public Event ShowedView As EventHandler(Of EventArgsViewLink)
        Public Event HidView As EventHandler(Of EventArgs)

        Public Event CommandNew As EventHandler(Of EventArgs)
        Public Event CommandSetup As EventHandler(Of EventArgs)
        Public Event CommandDelete As EventHandler(Of EventArgs)
        Public Event CommandSaveAs As EventHandler(Of EventArgs)
        Public Event CommandPrint As EventHandler(Of EventArgs)
        Public Event CommandPrintPreview As EventHandler(Of EventArgs)

    End Class

End Namespace
