' Edits the name and URL of a webcam map item, with a link that opens the typed URL as a test. The
' caller sets MapConfig, MapItemConfig and optionally ReadOnly before showing the dialog. Load
' copies the item into length-limited text boxes, and OK trims, checks and writes both values
' back. In read-only mode the inputs and OK are disabled.
Imports Bribelio.DortaTra.Service
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Core
Imports DortaTra.WinForms

Namespace Maps
Public Class FormSetupMapItemWebCam

    'VARIABLES: Form 
    Private m_cfgMap As ConfigMap = Nothing
    Private m_cfgMapItem As ConfigMapItemWebCam = Nothing
    Private m_bReadOnly As Boolean = False

    Private Sub FormSetupMapItemWebCam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then
            Me.DialogResult = DialogResult.Abort
            Return
        End If

        Me.txtName.MaxLength = 32
        Me.txtName.Text = m_cfgMapItem.WebCamName

        Me.txtUrl.MaxLength = 255
        Me.txtUrl.Text = m_cfgMapItem.WebCamUrl

        Me.txtName.Enabled = Not m_bReadOnly
        Me.txtUrl.Enabled = Not m_bReadOnly
        Me.btnOK.Enabled = Not m_bReadOnly
    End Sub

    Private Sub lnkTest_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkTest.LinkClicked
        ' Trimming writes back into the box, so a URL of only spaces counts as empty, and the test
        ' uses the same value OK would save.
        Me.txtUrl.Text = Me.txtUrl.Text.Trim()

        If Me.txtUrl.Text.Length <= 0 Then
            Me.txtUrl.Focus()
            MessageBox.Show(Strings.ErrorMapItemWebcamMustEnterUrl, MessageBoxType.Error)
            Return
        End If

        Try
            ' The URL goes straight to Process.Start. Any exception it raises is shown as its
            ' message, and the dialog stays open.
            System.Diagnostics.Process.Start(Me.txtUrl.Text)
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, MessageBoxType.Error)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.None

        If m_cfgMap Is Nothing OrElse m_cfgMapItem Is Nothing Then Return

        ' Read-only mode skips all checks and writes, leaving DialogResult at None.
        If Not m_bReadOnly Then
            Me.txtName.Text = Me.txtName.Text.Trim()

            If Me.txtName.Text.Length <= 0 Then
                Me.txtName.Focus()
                MessageBox.Show(Strings.ErrorMapItemWebcamMustEnterName, MessageBoxType.Error)
                Return
            End If

            ' The name is checked for uniqueness before the URL is checked, so a duplicate name is
            ' reported even when the URL is also empty. The item's own ID is exempt, so an
            ' unchanged name passes.
            Dim cfgItem As ConfigMapItemWebCam = ConfigMapItemWebCam.GetFromCollection(m_cfgMap.Items, Me.txtName.Text)

            If cfgItem IsNot Nothing Then
                If Not cfgItem.ID.Equals(m_cfgMapItem.ID) Then
                    Me.txtName.Focus()
                    MessageBox.Show(Strings.ErrorMapItemWebcamNameAlreadyExists, MessageBoxType.Error)
                    Return
                End If
            End If

            Me.txtUrl.Text = Me.txtUrl.Text.Trim()

            If Me.txtUrl.Text.Length <= 0 Then
                Me.txtUrl.Focus()
                MessageBox.Show(Strings.ErrorMapItemWebcamMustEnterUrl, MessageBoxType.Error)
                Return
            End If

            ' Both fields are written only after every check passes, so a rejected attempt leaves
            ' the item unchanged.
            m_cfgMapItem.WebCamName = Me.txtName.Text
            m_cfgMapItem.WebCamUrl = Me.txtUrl.Text

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    'PROPERTIES
    Public Property MapConfig() As ConfigMap
        Get
            Return m_cfgMap
        End Get
        Set(value As ConfigMap)
            m_cfgMap = value
        End Set
    End Property

    Public Property MapItemConfig() As ConfigMapItemWebCam
        Get
            Return m_cfgMapItem
        End Get
        Set(value As ConfigMapItemWebCam)
            m_cfgMapItem = value
        End Set
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return m_bReadOnly
        End Get
        Set(ByVal value As Boolean)
            m_bReadOnly = value
        End Set
    End Property

End Class
End Namespace
