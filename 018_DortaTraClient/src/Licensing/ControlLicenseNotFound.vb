Namespace Licensing
''' <summary>
''' Static panel whose texts and dongle image all come from designer resources.
''' </summary>
Public Class ControlLicenseNotFound
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
End Namespace
