' Designer-built form that satisfies IFormPanel by handing out itself as its Form.
Namespace Properties
Public Class FormPanelProperties
    Implements DortaTra.Client.Viewing.IFormPanel

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements DortaTra.Client.Viewing.IFormPanel.Form
        Get
            ' Callers get this same instance, not a new or separate form.
            Return Me
        End Get
    End Property
End Class
End Namespace
