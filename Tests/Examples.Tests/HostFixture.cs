using System;
using System.Diagnostics;
using System.IO;

namespace Examples.Tests
{
    /// <summary>
    /// Starts host/run.sh on ports 28906..28909 for a test class and ends it with SIGTERM.
    /// </summary>
    public sealed class HostFixture : IDisposable
    {
        public readonly string Root = AppDomain.CurrentDomain.BaseDirectory;

        /// <summary>
        /// The page addresses the script prints, in the order of its list of example pages.
        /// </summary>
        public readonly string[] Urls = new string[4];

        private readonly Process host;

        public HostFixture()
        {
            while (!File.Exists(Path.Combine(this.Root, "host/run.sh")))
                this.Root = Path.GetDirectoryName(this.Root.TrimEnd('/'));
            ProcessStartInfo info = new ProcessStartInfo("bash", "host/run.sh 28906");
            info.WorkingDirectory = this.Root;
            info.UseShellExecute = false;
            info.RedirectStandardOutput = true;
            this.host = Process.Start(info);
            for (int i = 0; i < 4; i++)
                this.Urls[i] = this.host.StandardOutput.ReadLine();
        }

        public void Dispose()
        {
            Process.Start("kill", this.host.Id.ToString()).WaitForExit();
            this.host.WaitForExit();
        }
    }
}
