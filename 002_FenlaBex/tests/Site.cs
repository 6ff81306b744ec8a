/*
 * Serves a site folder for tests: it copies the pages and the test's DLLs plus WebHost.exe into a
 * fresh temporary root, starts WebHost under mono on a free loopback port, and waits for its first
 * output line. Get downloads pages as UTF-8, and Dispose kills the host and deletes the copy.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

/// <summary>
/// A copy of a site folder served by stubs/WebHost on a free loopback port, with the test's own
/// assemblies in its bin folder.
/// </summary>
public class Site : IDisposable
{
    public readonly string Root;
    public readonly int Port;
    private Process process;

    /// <summary>
    /// Climbs from the test output folder through parent folders until one holds Backend.slnx, then
    /// resolves the relative path against it.
    /// </summary>
    public static string RepoPath(string relative)
    {
        string dir = AppDomain.CurrentDomain.BaseDirectory;
        while (!File.Exists(Path.Combine(dir, "Backend.slnx")))
            dir = Path.GetDirectoryName(dir.TrimEnd('/'));
        return Path.Combine(dir, relative);
    }

    public Site(string sourceFolder)
    {
        Root = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
        Directory.CreateDirectory(Path.Combine(Root, "bin"));
        foreach (string file in Directory.GetFiles(sourceFolder))
            File.Copy(file, Path.Combine(Root, Path.GetFileName(file)));
        foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory))
            if (file.EndsWith(".dll") || file.EndsWith("WebHost.exe"))
                File.Copy(file, Path.Combine(Root, "bin", Path.GetFileName(file)));
        // Port 0 makes the system choose a free port. The listener is stopped right away so
        // WebHost can bind that number.
        TcpListener l = new TcpListener(IPAddress.Loopback, 0);
        l.Start();
        Port = ((IPEndPoint)l.LocalEndpoint).Port;
        l.Stop();
        process = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Root, "bin", "WebHost.exe") + "\" \"" + Root + "\" " + Port) { UseShellExecute = false, RedirectStandardOutput = true });
        // The first line WebHost writes is taken as the sign that it is ready, so Get is not
        // called before it listens.
        process.StandardOutput.ReadLine();
    }

    public string Get(string path)
    {
        using (WebClient client = new WebClient())
        {
            // UTF-8 decoding keeps the Chinese text of the pages intact for the assertions.
            client.Encoding = System.Text.Encoding.UTF8;
            return client.DownloadString("http://127.0.0.1:" + Port + path);
        }
    }

    public void Dispose()
    {
        // The host is killed before the folder is deleted.
        process.Kill();
        Directory.Delete(Root, true);
    }
}
