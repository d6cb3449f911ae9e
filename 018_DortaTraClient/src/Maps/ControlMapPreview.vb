Namespace Maps
''' <summary>
''' Shows a map's background image scaled to fit, keeping its proportions. An empty name or a
''' file that cannot be read shows the map's blank background text instead.
''' </summary>
Public Class ControlMapPreview
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' Owned by this control: replaced by each UpdatePreview call and disposed there and in
    ''' Dispose. While it is Nothing, OnPaint draws the blank-background text instead of an image.
    ''' </summary>
    Private m_image As Image = Nothing
    Private m_strFileName As String = String.Empty

    Public Sub New()
        MyBase.New()
        ' ResizeRedraw repaints the whole control on every resize, so the fitted size and centring
        ' are recomputed. UserPaint and AllPaintingInWmPaint leave all drawing to OnPaint, and
        ' double buffering avoids flicker.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint, True)
        Me.BackColor = SystemColors.Window
    End Sub

    ''' <summary>The file shown; empty when none.</summary>
    Public ReadOnly Property FileName As String
        Get
            Return m_strFileName
        End Get
    End Property

    ''' <summary>Loads the background image file and redraws the preview.</summary>
    Public Sub UpdatePreview(ByVal strFileName As String)
        ' The old image is released before anything else, so a failed or empty new name still
        ' clears the previous picture.
        If m_image IsNot Nothing Then
            m_image.Dispose()
            m_image = Nothing
        End If
        ' A Nothing argument is stored as an empty string, so FileName never returns Nothing.
        m_strFileName = If(strFileName, String.Empty)
        If m_strFileName.Length > 0 AndAlso System.IO.File.Exists(m_strFileName) Then
            Try
                ' The image is copied so the file is not kept open.
                Using imgFile As Image = Image.FromFile(m_strFileName)
                    m_image = New Bitmap(imgFile)
                End Using
            Catch ex As Exception
                ' On any load error the image stays Nothing, but the file name is still kept in
                ' FileName.
                m_image = Nothing
            End Try
        End If
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim rectClient As Rectangle = Me.ClientRectangle
        ' The zero-size test also guards the divisions by width and height below.
        If m_image Is Nothing OrElse m_image.Width = 0 OrElse m_image.Height = 0 Then
            TextRenderer.DrawText(e.Graphics, Core.Strings.MapBackgroundBlank, Me.Font, rectClient, SystemColors.GrayText, _
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
        Else
            ' The smaller ratio keeps the whole image inside the client area. For example, a
            ' 200x100 client and a 400x400 image give ratios 0.5 and 0.25, so the image is drawn
            ' 100x100 at left offset (200-100)\2 = 50 and top offset 0.
            Dim dScale As Double = System.Math.Min(rectClient.Width / m_image.Width, rectClient.Height / m_image.Height)
            Dim sizeImage As New Size(CInt(m_image.Width * dScale), CInt(m_image.Height * dScale))
            e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            e.Graphics.DrawImage(m_image, New Rectangle(rectClient.Left + (rectClient.Width - sizeImage.Width) \ 2, _
                                                        rectClient.Top + (rectClient.Height - sizeImage.Height) \ 2, _
                                                        sizeImage.Width, sizeImage.Height))
        End If
        ' The border is drawn last, so it lies over the image or text.
        ControlPaint.DrawBorder(e.Graphics, rectClient, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The image is released only when disposing is True, which is during explicit disposal.
        If disposing AndAlso m_image IsNot Nothing Then
            m_image.Dispose()
            m_image = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
