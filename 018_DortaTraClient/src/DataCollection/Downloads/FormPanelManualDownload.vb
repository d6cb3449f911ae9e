' Windows Forms panel that exposes itself to a host through IFormPanel. Two of its links only
' raise events, so the host decides what download and import do. The third link turns an image
' resource into a WPF BitmapSource and passes it, with the main form, to the file import routine.
Imports DortaTra.Client.Viewing
Imports DortaTra.WpfForms.ApexZ
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop
Imports System.Windows.Media

Namespace DataCollection.Downloads
Public Class FormPanelManualDownload
    Implements IFormPanel

    Public Event CommandDownloadData As EventHandler(Of EventArgs)

    Public Event CommandImportData As EventHandler(Of EventArgs)

    Private Sub FormPanelManualDownload_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub lnkDownload_LinkClicked(sender As Object, e As EventArgs) Handles lnkDownload.LinkClicked

        RaiseEvent CommandDownloadData(Me, EventArgs.Empty)

    End Sub

    Private Sub lnkImport_LinkClicked(sender As Object, e As EventArgs) Handles lnkImport.LinkClicked

        RaiseEvent CommandImportData(Me, EventArgs.Empty)

    End Sub

    Public ReadOnly Property Form As System.Windows.Forms.Form Implements IFormPanel.Form
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' Win32 GDI call used to free the bitmap handle made by GetHbitmap.
    ''' </summary>
    Private Declare Function DeleteObject Lib "gdi32.dll" (hObject As IntPtr) As Boolean

    Private Sub ImportLSDxFileClick(sender As Object, e As EventArgs) Handles ImageLinkLabel1.LinkClicked
        ' GetHbitmap creates a new GDI handle that this method owns and must free.
        Dim hBitmap As IntPtr = Images.TransferDataFromApexZs.GetHbitmap()
        Dim bitmapSource As BitmapSource
        Try
            ' IntPtr.Zero means no palette, Int32Rect.Empty takes the whole bitmap, and the size
            ' options scale the result to 96 by 96 pixels.
            bitmapSource = System.Windows.Interop.Imaging.CreateBitmapSourceFromHBitmap(
                hBitmap,
                IntPtr.Zero,
                System.Windows.Int32Rect.Empty, BitmapSizeOptions.FromWidthAndHeight(96, 96)
                )
        Finally
            ' The Finally block frees the handle even if conversion throws, so no GDI handle
            ' leaks.
            DeleteObject(hBitmap)
        End Try
        ImportLSDxFile.GetFileNameAndImport(AppInfo.MainForm, bitmapSource)
    End Sub
End Class
End Namespace
