' Exposes this form as an IFormPanel and inserts the product name into its details label on load.
Imports DortaTra.Client.Viewing
Imports DortaTra.Core

Public Class FormPanelAdmin
    Implements IFormPanel

    Private Sub FormPanelMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The label's designer text serves as the format string, so its {0} placeholder receives
        ' the product name.
        lblDetails.Text = String.Format(lblDetails.Text, AppInfo.ProductName)
    End Sub

    ''' <inheritdoc/>
    Public ReadOnly Property Form As Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

End Class
