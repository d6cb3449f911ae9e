' A Windows Forms options form that exposes itself to callers through the IFormPanel interface.
Imports DortaTra.Client.Viewing

Namespace RealTimeStatus
Public Class FormPanelRtStatusOptions
    Implements IFormPanel

    Public Sub New()
        InitializeComponent()
    End Sub

    Public ReadOnly Property Form() As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            ' Returns this same instance, so callers work with the live form.
            Return Me
        End Get
    End Property

End Class
End Namespace
