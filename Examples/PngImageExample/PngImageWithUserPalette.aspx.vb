' Renders DocumentA.pdf into a PNG that uses an eight-colour indexed palette, then shows the image
' on the page. Page_Load gets its source folder from GetPDFPath, which searches upward from the
' application's base directory for a PDFs folder.
Imports System.IO
Imports Evviria.PDF.Rasterizer

Public Class PngImageWithUserPalette
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim pdfPath As String = GetPDFPath()

        ' Initialize the PdfRasterizer object with a pdf file.
        Dim rasterizer As New PdfRasterizer(Path.Combine(pdfPath, "DocumentA.pdf"))

        ' Set the user-defined palette and output PNG format.
        Dim paletteColors() As Drawing.Color = {Drawing.Color.FromArgb(255, 0, 0, 0), Drawing.Color.FromArgb(255, 255, 255, 255), Drawing.Color.FromArgb(255, 255, 0, 0), Drawing.Color.FromArgb(255, 0, 255, 0), Drawing.Color.FromArgb(255, 0, 0, 255), Drawing.Color.FromArgb(255, 255, 255, 0), Drawing.Color.FromArgb(255, 0, 255, 255), Drawing.Color.FromArgb(255, 255, 0, 255)}
        Dim userPalette As UserPalette = New UserPalette(paletteColors)
        ' Error-diffusion dithering spreads each pixel's rounding error onto nearby pixels, so
        ' colours outside the eight-entry palette come out as mixed patterns.
        Dim indexedColor As PngIndexedColorFormat = New PngIndexedColorFormat(userPalette, 100, DitheringAlgorithm.ErrorDiffusion)
        indexedColor.ColorPalette = userPalette
        Dim pngImage As PngImageFormat = New PngImageFormat(indexedColor)
        Dim size As New FixedImageSize(595.0F, 841.0F)

        ' Rasterize the PDF page to a PngImage file.
        rasterizer.Draw(AppDomain.CurrentDomain.BaseDirectory & "\Output\PngImageWithUserPalette.png", pngImage, size)
        ' The relative URL points at the Output folder under the base directory, which is where
        ' Draw wrote the file.
        RasterizerOutput.ImageUrl = "Output\PngImageWithUserPalette.png"
    End Sub

    Private Shared Function GetPDFPath() As String

        Dim pdfPath As String = AppDomain.CurrentDomain.BaseDirectory

        ' Without this, GetDirectoryName("C:\site\") would return "C:\site" and the first loop
        ' step would not move up a level.
        If pdfPath.EndsWith(CStr(Path.DirectorySeparatorChar)) Then pdfPath = Path.GetDirectoryName(pdfPath)

        ' Climbs one level per pass. At a root, GetDirectoryName returns Nothing and
        ' Directory.Exists(Nothing) is False, so the loop ends.
        While Directory.Exists(pdfPath) AndAlso Not Directory.Exists(Path.Combine(pdfPath, "PDFs"))
            pdfPath = Path.GetDirectoryName(pdfPath)
        End While

        ' Covers both ways the loop can end: reaching a root with Nothing, or finding the folder.
        If pdfPath IsNot Nothing AndAlso Directory.Exists(Path.Combine(pdfPath, "PDFs")) Then
            Return pdfPath & "\PDFs"

        Else
            Throw New Exception("File path for pdf files could not be found.")
        End If
    End Function

End Class
