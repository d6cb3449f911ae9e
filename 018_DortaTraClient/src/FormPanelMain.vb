' Main panel form that shows the welcome text with the product name and answers its link clicks.
' It opens the PDF manual and the about dialog, starts a web link, and hands off to the WPF
' download, audit trail, import and configuration routines. Each of those routines receives
' AppInfo.MainForm.
Imports DortaTra.Client.Viewing

Public Class FormPanelMain
  Implements IFormPanel

  Private Sub FormPanelMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' The designer text of lblWelcome is used as a format string, so it needs a {0} placeholder
    ' for the product name.
    Me.lblWelcome.Text = String.Format(Me.lblWelcome.Text, AppInfo.ProductName)
  End Sub

  ' Open PDF manual.
  Private Sub lnkManual_LinkClicked(sender As Object, e As EventArgs) Handles lnkManual.LinkClicked
    ' Every exception is swallowed here, so a failed start leaves no trace beyond the shell error
    ' dialog.
    Try
      Dim myProcess As New System.Diagnostics.Process
      If myProcess IsNot Nothing Then
        With myProcess.StartInfo
          ' Shell execution lets the file open in its associated viewer, and the relative file
          ' name is resolved against the startup folder.
          .UseShellExecute = True
          .WorkingDirectory = Application.StartupPath
          .FileName = "DortaTra.pdf"
          .ErrorDialog = True
          ' Shell error dialogs appear with this panel as their parent.
          .ErrorDialogParentHandle = Me.Handle
        End With
        myProcess.Start()
      End If
    Catch
    End Try

  End Sub

  Private Sub lnkWebsiteLorledor_LinkClicked(sender As Object, e As EventArgs) Handles lnkWebsiteLorledor.LinkClicked
    System.Diagnostics.Process.Start("http://www.contoso.example")
  End Sub

  Private Sub lnkAbout_LinkClicked(sender As Object, e As EventArgs) Handles lnkAbout.LinkClicked
    ' Using disposes the modal dialog after it closes.
    Using mForm As New FormAbout
    If mForm IsNot Nothing Then
      mForm.ShowDialog()
    End If
    End Using
  End Sub

  Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
    Get
      Return Me
    End Get
  End Property

  Private Declare Function DeleteObject Lib "gdi32.dll" (hObject As IntPtr) As Boolean


  Private Sub ImageLinkLabel1_LinkClicked(sender As Object, e As EventArgs) Handles lnkApexDataDownload.LinkClicked
    DortaTra.WpfForms.ApexZ.ApexDataDownload.DownloadData(AppInfo.MainForm)
  End Sub

  Private Sub LnkApexAuditTrail_LinkClicked(sender As Object, e As EventArgs) Handles LnkApexAuditTrail.LinkClicked
    DortaTra.WpfForms.ApexZ.ApexAuditTrailDownload.DownloadAuditTrail(AppInfo.MainForm)
  End Sub

  Private Sub ImageLinkLabel3_LinkClicked(sender As Object, e As EventArgs) Handles ImageLinkLabel3.LinkClicked
    Dim mIcon As Bitmap = Images.TransferDataFromApexZs
    Dim mIconSource As System.Windows.Media.Imaging.BitmapSource
    ' GetHbitmap creates a GDI handle owned by this code, and the Finally block deletes it even if
    ' conversion throws.
    Dim hBitmap As IntPtr = mIcon.GetHbitmap()
    Try
      ' The bitmap is turned into a 96 by 96 WPF BitmapSource that the import dialog can use as
      ' its icon.
      mIconSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                                    hBitmap,
                                    IntPtr.Zero,
                                    System.Windows.Int32Rect.Empty,
                                    System.Windows.Media.Imaging.BitmapSizeOptions.FromWidthAndHeight(96, 96))
    Finally
      DeleteObject(hBitmap)
    End Try
    DortaTra.WpfForms.ApexZ.ImportLSDxFile.GetFileNameAndImport(AppInfo.MainForm, mIconSource)

  End Sub

  Private Sub LnkConfigManager_LinkClicked(sender As Object, e As EventArgs) Handles LnkConfigManager.LinkClicked
    DortaTra.WpfForms.ApexZ.ApexConfigManager.OpenConfigManager(AppInfo.MainForm)
  End Sub
End Class
