' Task panel form that implements IFormPanel by returning itself as the Form; its layout comes
' from InitializeComponent.
Imports DortaTra.Client.Viewing

Namespace DataCollection
Public Class FormPanelIoOptions
  Implements IFormPanel

  Public Sub New()
    InitializeComponent()
  End Sub

  Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
    Get
      Return Me
    End Get
  End Property

End Class
End Namespace
