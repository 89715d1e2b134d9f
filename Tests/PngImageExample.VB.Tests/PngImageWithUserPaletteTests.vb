Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' A single xUnit test that checks a host script end to end. It finds the folder holding the
''' script, starts the script, takes the page address from the script's output, fetches the page and
''' then the image the page links to, and checks the image's header bytes and pixels. The host
''' process is killed in Finally whether the assertions pass or fail.
''' </summary>
Public Class PngImageWithUserPaletteTests

    ' Starts host/run.sh (ports 28916..28919), gets the Visual Basic page as a browser does, then the image
    ' it shows; the page must have just written it into its Output folder as an indexed 595x841 PNG
    ' whose pixels are all user palette colours, the page's red rectangle among them.
    <Fact>
    Public Sub PngWithUserPaletteHoldsOnlyTheEightColours()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs one folder per pass; BaseDirectory ends in "/", so trimming it makes
        ' GetDirectoryName drop the last folder, e.g. ".../bin/Debug/" becomes ".../bin".
        While Not File.Exists(Path.Combine(root, "host/run.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        Dim info As New ProcessStartInfo("bash", "host/run.sh 28916") With {
            .WorkingDirectory = root, .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim host As Process = Process.Start(info)
        Try
            Dim pageUrl As String = Nothing
            ' ReadLine blocks until each line arrives, so this waits for the host; only the fourth
            ' line is kept as the page URL.
            For i As Integer = 0 To 3
                pageUrl = host.StandardOutput.ReadLine()
            Next
            Dim start As DateTime = DateTime.UtcNow.AddSeconds(-2)
            Dim web As New WebClient()
            Dim html As String = web.DownloadString(pageUrl)
            Dim img As Match = Regex.Match(html, "<img id=""RasterizerOutput"" src=""(Output\\[^""]+)""")
            Assert.True(img.Success, html)
            ' Swapping backslashes for slashes lets one string serve as both a relative file path
            ' and a relative URL.
            Dim url As String = img.Groups(1).Value.Replace("\"c, "/"c)
            Assert.True(File.GetLastWriteTimeUtc(Path.Combine(root, "Examples/PngImageExample", url)) > start)
            Dim png As Byte() = web.DownloadData(New Uri(New Uri(pageUrl), url))
            ' Byte 25 is the IHDR colour type: 8 signature bytes, 4 length bytes, 4 type bytes,
            ' then width and height (4 bytes each) and bit depth at byte 24.
            Assert.Equal(3, CInt(png(25))) ' PNG colour type 3: indexed
            Using image As New Bitmap(New Bitmap(New MemoryStream(png)))
                Assert.Equal(New Size(595, 841), image.Size)
                Dim pixels(595 * 841 - 1) As Integer
                ' With 32bppArgb and a width of 595, each row is 2380 bytes, so one copy fills one
                ' Integer per pixel.
                Dim data As BitmapData = image.LockBits(New Rectangle(0, 0, 595, 841), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
                Marshal.Copy(data.Scan0, pixels, 0, pixels.Length)
                image.UnlockBits(data)
                Dim palette As New HashSet(Of Integer)(Array.ConvertAll({Color.Black, Color.White, Color.Red, Color.Lime, Color.Blue, Color.Yellow, Color.Cyan, Color.Magenta}, Function(c) c.ToArgb()))
                Dim colours As New HashSet(Of Integer)(pixels)
                ' Every distinct pixel colour must be one of the eight palette ARGB values.
                Assert.Subset(palette, colours)
                Assert.Contains(Color.Red.ToArgb(), colours)
            End Using
        Finally
            Process.Start("kill", host.Id.ToString()).WaitForExit()
            host.WaitForExit()
        End Try
    End Sub

End Class
