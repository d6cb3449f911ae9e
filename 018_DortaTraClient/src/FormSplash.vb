Imports DortaTra.Core


Public Class FormSplash

    Public Sub New()
        InitializeComponent()
    End Sub

    '-------------------------------------------------------------------------------
    'initialize splash screen
    '-------------------------------------------------------------------------------
    Private Sub FrmSplash_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'store application image in backgound image
        BackgroundImage = Images.SplashScreen
        ' Without a splash image the form keeps the size and position set in its resources.
        If BackgroundImage IsNot Nothing Then

            'set control dimensions to match image
            Me.ClientSize = BackgroundImage.Size

            'set position to center of screen
            CenterToScreen()
        End If

        'show current application version
        lblVersion.Text = String.Format(lblVersion.Text, AppInfo.VerString)

        'show program name, copyright, & company name
        Dim strCopyright As String = String.Format(Strings.SplashScreenCopyright, AppInfo.Copyright, Application.CompanyName)
        lblCopyright.Text = strCopyright

        ' The wait cursor is set last and shows while the pointer is over the splash.
        Cursor = Cursors.WaitCursor
    End Sub

End Class
