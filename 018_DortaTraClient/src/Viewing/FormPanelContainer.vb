' Dock window that hosts one panel form at a time. Setting FormPanel embeds the new form as a
' borderless, scrolling child that fills the window, then hides and removes the previous one.
' Assigning the panel that is already hosted does nothing, and assigning Nothing only removes the
' current panel.
Namespace Viewing
Public Class FormPanelContainer
    Inherits WeifenLuo.WinFormsUI.Docking.DockContent

    Private m_formPanel As IFormPanel = Nothing

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub FormPanelContainer_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = Icons.TaskPanel
    End Sub

    Public Property FormPanel() As IFormPanel
        Get
            Return m_formPanel
        End Get
        Set(ByVal Value As IFormPanel)
            If Not (Value Is m_formPanel) Then
                If Not Value Is Nothing Then
                    With Value.Form
                        ' A top-level form cannot be added to another control's Controls
                        ' collection, so it is made a child first.
                        If .TopLevel Then .TopLevel = False
                        .AutoScroll = True
                        .FormBorderStyle = FormBorderStyle.None
                        .Dock = DockStyle.Fill
                        .Visible = True
                    End With
                    Me.Controls.Add(Value.Form)
                End If

                ' The new form is added before the old one is removed, so the window never holds
                ' zero forms during a swap.
                If Not m_formPanel Is Nothing Then
                    m_formPanel.Form.Visible = False
                    Me.Controls.Remove(m_formPanel.Form)
                End If

                m_formPanel = Value
            End If
        End Set
    End Property
End Class
End Namespace
