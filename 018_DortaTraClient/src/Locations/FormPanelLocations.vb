' Turns link clicks on this panel form into command events for subscribers to act on, except
' upload, which the panel handles itself by opening a modal wizard; the IFormPanel implementation
' hands callers the panel as a Form.
Imports Bribelio.WinForms

Imports DortaTra.Client.Forms
Imports DortaTra.Client.Viewing

Namespace Locations
Public Class FormPanelLocations
    Implements IFormPanel

#Region " Events "

    ''' <summary>
    ''' Each command event is raised with this panel as sender and EventArgs.Empty, so handlers
    ''' learn only which link was clicked.
    ''' </summary>
    Public Event CommandSetup As EventHandler(Of EventArgs)
    Public Event CommandSaveAs As EventHandler(Of EventArgs)
    Public Event CommandPrint As EventHandler(Of EventArgs)
    Public Event CommandPrintPreview As EventHandler(Of EventArgs)

#End Region

    Private Sub FormPanelLocations_Load(sender As Object, e As EventArgs) Handles Me.Load


    End Sub

#Region " Commands "
    Private Sub lnkSetup_LinkClicked(sender As Object, e As EventArgs) Handles lnkSetup.LinkClicked
        RaiseEvent CommandSetup(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkSaveAs_LinkClicked(sender As Object, e As EventArgs) Handles lnkSaveAs.LinkClicked
        RaiseEvent CommandSaveAs(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkPrint_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrint.LinkClicked
        RaiseEvent CommandPrint(Me, EventArgs.Empty)
    End Sub
    Private Sub lnkPrintPreview_LinkClicked(sender As Object, e As EventArgs) Handles lnkPrintPreview.LinkClicked
        RaiseEvent CommandPrintPreview(Me, EventArgs.Empty)
    End Sub

    Private Sub lnkUpload_LinkClicked(sender As Object, e As EventArgs) Handles lnkUpload.LinkClicked
        ' The Using block disposes the wizard once ShowDialog returns, so each click builds a
        ' fresh wizard.
        Using wizard = New FormLocationUploadWizard
        If wizard IsNot Nothing Then
            wizard.ShowDialog()
        End If
        End Using
    End Sub


#End Region

#Region " IFormPanel "

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            ' Returns the panel instance itself.
            Return Me
        End Get
    End Property

#End Region

End Class
End Namespace
