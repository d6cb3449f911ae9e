Imports System.Drawing.Printing

Namespace Printing

''' <summary>
''' Page measurements shared by the documents that print views (graphs, maps, spreadsheets).
''' </summary>
Public Class PrintServices

    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The printable area of a page of the document: the page less its margins, in hundredths
    ''' of an inch, turned when the default page settings are landscape.
    ''' </summary>
    Public Shared Function GetContentBoundsFrom(ByVal doc As PrintDocument) As Rectangle
        If doc Is Nothing Then Return Rectangle.Empty
        Dim settings As PageSettings = doc.DefaultPageSettings
        Dim sizePage As New Size(settings.PaperSize.Width, settings.PaperSize.Height)
        If settings.Landscape Then sizePage = New Size(sizePage.Height, sizePage.Width)
        Dim margins As Margins = settings.Margins
        Return New Rectangle(margins.Left, margins.Top, _
                             System.Math.Max(0, sizePage.Width - margins.Left - margins.Right), _
                             System.Math.Max(0, sizePage.Height - margins.Top - margins.Bottom))
    End Function

End Class

End Namespace
