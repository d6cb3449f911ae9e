' Dock window that shows one view form below a title bar. ShowView first hides any current view
' and sets the title from the link. It then embeds the form as a borderless child, sized to the
' space under the title and anchored on all sides, lets the controller show the link, and puts the
' focus inside the form. HideView asks the controller to hide and removes the form from the
' window.
Imports Bribelio.DotNet.Win32
Imports WeifenLuo.WinFormsUI.Docking

Namespace Viewing
Public Class FormViewContainer
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent


    Private m_formView As IFormView = Nothing

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub FormViewContainer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public ReadOnly Property ViewLink() As ViewLink
        Get
            Return ctlViewTitle.ViewLink
        End Get
    End Property

    Public ReadOnly Property FormView() As IFormView
        Get
            Return m_formView
        End Get
    End Property




    Public Sub ShowView(ByVal formView As IFormView, ByVal lnkView As ViewLink)
        ' Runs even when the same form is shown again, so that form is removed and then added
        ' back.
        Me.HideView()

        m_formView = formView
        Me.ctlViewTitle.ViewLink = lnkView

        If Not m_formView Is Nothing Then
            With m_formView.Form
                If .TopLevel Then .TopLevel = False
                .FormBorderStyle = FormBorderStyle.None
                .Top = ctlViewTitle.Bottom
                .Left = 0
                .Height = Me.Height - .Top
                .Width = Me.Width
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top

            End With
            Me.Controls.Add(m_formView.Form)

            ' The controller is told to show only after the form is parented and laid out in this
            ' window.
            m_formView.Controller.ShowView(lnkView)

            With m_formView.Form()
                ' When nothing inside the form is focused, this selects the first tab stop among
                ' nested controls, wrapping around. If none can be selected, the form itself takes
                ' focus.
                If .ActiveControl Is Nothing AndAlso Not .SelectNextControl(m_formView.Form, True, True, True, False) Then
                    .Focus()
                End If

            End With
        End If
    End Sub

    Public Sub HideView()
        If Not m_formView Is Nothing Then
            Me.ctlViewTitle.ViewLink = Nothing
            m_formView.Controller.HideView()
            Me.Controls.Remove(m_formView.Form)
        End If
    End Sub
End Class
End Namespace
