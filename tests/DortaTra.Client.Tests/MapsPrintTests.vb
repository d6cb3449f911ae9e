Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Reflection
Imports Bribelio.DortaTra.Service.Maps
Imports DortaTra.Client.Maps
Imports DortaTra.Client.Printing
Imports UMD.HCIL.Piccolo

''' <summary>
''' Prints the map view twice into preview controllers and checks that the map fills the page and
''' that the canvas returns to the view's client rectangle after each print.
''' </summary>
Public Class MapsPrintTests

    <Fact>
    Public Sub EveryPrintFillsThePageWithTheMapAndGivesTheViewItsCanvasBack()
        ' The view's client size fixes the on-screen canvas size that each print is compared
        ' against.
        Using db As New AlarmsDatabase(), view As New FormViewMap With {.ClientSize = New Size(624, 474)}
            ' A 40 x 30 all-red PNG in the fixture folder is the map background, so any map pixel
            ' on the printed page is red.
            Dim sBackground As String = Path.Combine(db.Folder, "red.png")
            Using bmp As New Bitmap(40, 30)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Red)
                End Using
                bmp.Save(sBackground, Imaging.ImageFormat.Png)
            End Using
            view.Show()
            ' Reads private instance fields by name through reflection; a wrong name makes
            ' GetField return Nothing and GetValue then throws, failing the test.
            Dim field = Function(sName As String) GetType(FormViewMap).GetField(sName, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view)
            DirectCast(field("_m_mapController"), MapController).MapConfig = New ConfigMap With {.BackgroundFileName = sBackground}
            Dim canvas As PCanvas = DirectCast(field("_canvasMap"), PCanvas)
            Dim doc As PrintDocument = DirectCast(field("_docPrinter"), PrintDocument)
            ' Computed once and used on both passes to place the sample pixel, e.g. X 50 and Width
            ' 750 give x = 50 + 750 * 6 \ 10 = 500.
            Dim rect As Rectangle = PrintServices.GetContentBoundsFrom(doc)

            ' The canvas is 600 x 450 on screen; each print takes it at 1200 x 900, so a point 60% across
            ' and 75% down the page content is map (red), not the white around a screen-sized map.
            For i As Integer = 1 To 2
                ' A fresh preview controller on each pass keeps the pages in memory; the second
                ' pass checks that the first print left the canvas in a state that still prints.
                Dim preview As New PreviewPrintController()
                doc.PrintController = preview
                doc.Print()
                Using page As New Bitmap(preview.GetPreviewPageInfo()(0).Image)
                    Assert.Equal(Color.Red.ToArgb(), page.GetPixel(rect.X + rect.Width * 6 \ 10, rect.Y + rect.Height * 3 \ 4).ToArgb())
                End Using
                ' After each print the canvas must be back at the view's client rectangle.
                Assert.Equal(view.ClientRectangle, canvas.Bounds)
            Next
        End Using
    End Sub

End Class
