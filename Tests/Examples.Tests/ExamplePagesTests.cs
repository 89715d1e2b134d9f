using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Runtime.InteropServices;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using Xunit;

namespace Examples.Tests
{
    public class ExamplePagesTests : IClassFixture<HostFixture>
    {
        private readonly HostFixture host;

        public ExamplePagesTests(HostFixture host)
        {
            this.host = host;
        }

        [Fact]
        public void PngWithUserPaletteHoldsOnlyTheEightColours()
        {
            byte[] file;
            HashSet<int> colours = this.Open(0, "PngUserPaletteExample", out file);
            Assert.Equal(3, file[25]); // PNG colour type 3: indexed
            Color[] palette = { Color.Black, Color.White, Color.Red, Color.Lime, Color.Blue, Color.Yellow, Color.Cyan, Color.Magenta };
            Assert.Subset(new HashSet<int>(Array.ConvertAll(palette, c => c.ToArgb())), colours);
        }

        [Fact]
        public void GifHoldsOnlyWebSafeColours()
        {
            byte[] file;
            HashSet<int> colours = this.Open(1, "GifImageExample", out file);
            Assert.Equal("GIF8", Encoding.ASCII.GetString(file, 0, 4));
            Assert.All(colours, c => Assert.True((c >> 16 & 0xFF) % 51 == 0 && (c >> 8 & 0xFF) % 51 == 0 && (c & 0xFF) % 51 == 0));
        }

        [Fact]
        public void PngRgbIsTrueColour()
        {
            byte[] file;
            HashSet<int> colours = this.Open(2, "PngRgbImageExample", out file);
            Assert.Equal(2, file[25]); // PNG colour type 2: RGB
            Assert.True(colours.Count > 8);
        }

        // Eight users load the RGB page at once; each gets it and the image is whole.
        [Fact]
        public void UsersLoadingAPageAtOnceAllGetIt()
        {
            Task<string>[] loads = new Task<string>[8];
            for (int i = 0; i < loads.Length; i++)
                loads[i] = new WebClient().DownloadStringTaskAsync(this.host.Urls[2]);
            Assert.All(loads, load => Assert.Contains("RasterizerOutput", load.Result));
            byte[] file;
            this.Open(2, "PngRgbImageExample", out file);
        }

        // Gets the page as a browser does, then the image its RasterizerOutput shows; checks that
        // the page has just written that file into its application's Output folder, at 595x841,
        // with the page's red rectangle in it, and returns the file and its colours.
        private HashSet<int> Open(int app, string folder, out byte[] file)
        {
            DateTime start = DateTime.UtcNow.AddSeconds(-2);
            WebClient web = new WebClient();
            string html = web.DownloadString(this.host.Urls[app]);
            Match img = Regex.Match(html, "<img id=\"RasterizerOutput\" src=\"(Output\\\\[^\"]+)\"");
            Assert.True(img.Success, html);
            string url = img.Groups[1].Value.Replace('\\', '/');
            Assert.True(File.GetLastWriteTimeUtc(Path.Combine(this.host.Root, "Examples", folder, url)) > start);
            file = web.DownloadData(new Uri(new Uri(this.host.Urls[app]), url));
            using (Bitmap image = new Bitmap(new Bitmap(new MemoryStream(file))))
            {
                Assert.Equal(new Size(595, 841), image.Size);
                int[] pixels = new int[595 * 841];
                BitmapData data = image.LockBits(new Rectangle(0, 0, 595, 841), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb);
                Marshal.Copy(data.Scan0, pixels, 0, pixels.Length);
                image.UnlockBits(data);
                HashSet<int> colours = new HashSet<int>(pixels);
                Assert.Contains(Color.Red.ToArgb(), colours);
                return colours;
            }
        }
    }
}
