// Stand-in for a serial cable between a program and a device (overlay unit, GPS receiver, ...).
// A pseudo-terminal pair: the program opens the slave side under the port name it uses (a link
// named like "COM7" in its working directory, or any path), and a device stand-in answers on the
// master side. Processes that open such a port need the environment set by Prepare: the
// modem-control preload library (libmodemctl.so) and a Latin-1 locale, so that Mono's
// Encoding.Default is Windows code page 1252 as on Windows.
// Run as a program it is a loopback plug: "SerialLine.exe PORT [-- command args...]" echoes back
// every byte the program writes.
using System;
using System.Collections.Specialized;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

public sealed class SerialLine : IDisposable
{
    const int O_RDWR = 2, O_NOCTTY = 0x100, POLLIN = 1, TCSANOW = 0;

    [DllImport("libc", SetLastError = true)] static extern int posix_openpt(int flags);
    [DllImport("libc", SetLastError = true)] static extern int grantpt(int fd);
    [DllImport("libc", SetLastError = true)] static extern int unlockpt(int fd);
    [DllImport("libc")] static extern IntPtr ptsname(int fd);
    [DllImport("libc", SetLastError = true)] static extern int open(string path, int flags);
    [DllImport("libc", SetLastError = true)] static extern int close(int fd);
    [DllImport("libc", SetLastError = true)] static extern IntPtr read(int fd, byte[] buf, IntPtr count);
    [DllImport("libc", SetLastError = true)] static extern IntPtr write(int fd, byte[] buf, IntPtr count);
    [DllImport("libc", SetLastError = true)] static extern int poll(ref PollFd fds, uint nfds, int timeout);
    [DllImport("libc", SetLastError = true)] static extern int symlink(string target, string link);
    [DllImport("libc", SetLastError = true)] static extern int tcgetattr(int fd, byte[] termios);
    [DllImport("libc")] static extern void cfmakeraw(byte[] termios);
    [DllImport("libc", SetLastError = true)] static extern int tcsetattr(int fd, int action, byte[] termios);

    [StructLayout(LayoutKind.Sequential)]
    struct PollFd { public int fd; public short events; public short revents; }

    /// <summary>Windows code page 1252, for devices that speak in text.</summary>
    public static readonly Encoding Ansi = Encoding.GetEncoding(1252);

    readonly int master, slave;
    Thread loop;
    volatile bool stopping;

    /// <summary>The name the program opens (a link to the pty).</summary>
    public string PortPath { get; }
    /// <summary>The pty's own device path.</summary>
    public string SlavePath { get; }

    SerialLine(string portPath)
    {
        master = posix_openpt(O_RDWR | O_NOCTTY);
        if (master < 0 || grantpt(master) != 0 || unlockpt(master) != 0)
            throw new IOException("No pseudo-terminal: errno " + Marshal.GetLastWin32Error());
        SlavePath = Marshal.PtrToStringAnsi(ptsname(master));
        // Holding the slave open keeps the line up between the program's opens and closes.
        slave = open(SlavePath, O_RDWR | O_NOCTTY);
        var termios = new byte[256];
        if (slave < 0 || tcgetattr(slave, termios) != 0)
            throw new IOException("Cannot open " + SlavePath);
        cfmakeraw(termios);
        tcsetattr(slave, TCSANOW, termios);
        PortPath = Path.GetFullPath(portPath);
        File.Delete(PortPath);
        if (symlink(SlavePath, PortPath) != 0)
            throw new IOException("Cannot link " + PortPath + ": errno " + Marshal.GetLastWin32Error());
    }

    /// <summary>Opens a line whose program side is reached under portPath (e.g. "COM7").</summary>
    public static SerialLine Open(string portPath) => new SerialLine(portPath);

    public void Write(byte[] data)
    {
        int done = 0;
        while (done < data.Length)
        {
            var rest = data.Skip(done).ToArray();
            long n = (long)write(master, rest, (IntPtr)rest.Length);
            if (n <= 0 && stopping) return; // a device's thread writing while the line closes
            if (n <= 0) throw new IOException("Line write failed: errno " + Marshal.GetLastWin32Error());
            done += (int)n;
        }
    }

    public void Write(string text) => Write(Ansi.GetBytes(text));

    /// <summary>Waits up to timeoutMs for bytes from the program; returns what arrived (maybe none).</summary>
    public byte[] Read(int timeoutMs)
    {
        var p = new PollFd { fd = master, events = POLLIN };
        if (poll(ref p, 1, timeoutMs) <= 0 || (p.revents & POLLIN) == 0) return new byte[0];
        var buf = new byte[4096];
        long n = (long)read(master, buf, (IntPtr)buf.Length);
        return n > 0 ? buf.Take((int)n).ToArray() : new byte[0];
    }

    /// <summary>Runs the device's answer loop: each burst of bytes from the program is handed to received.</summary>
    public void Start(Action<byte[]> received)
    {
        loop = new Thread(() =>
        {
            while (!stopping)
            {
                var data = Read(100);
                if (data.Length > 0) received(data);
            }
        }) { IsBackground = true, Name = "SerialLine " + PortPath };
        loop.Start();
    }

    public void Dispose()
    {
        stopping = true;
        if (loop != null && loop != Thread.CurrentThread) loop.Join(1000);
        try { File.Delete(PortPath); } catch (IOException) { }
        close(slave);
        close(master);
    }

    // ---- the environment of a process that opens a stand-in line ----

    /// <summary>Folder holding libmodemctl.so and locale/ (the SerialLine project's output).</summary>
    public static string Home
    {
        get
        {
            var here = Path.GetDirectoryName(typeof(SerialLine).Assembly.Location);
            if (File.Exists(Path.Combine(here, "libmodemctl.so"))) return here;
            return typeof(SerialLine).Assembly.GetCustomAttributes<AssemblyMetadataAttribute>()
                .First(a => a.Key == "SerialLineHome").Value.TrimEnd('/');
        }
    }

    /// <summary>Sets LD_PRELOAD (modem-control lines), LOCPATH and LC_ALL (code page 1252) in env.</summary>
    public static void Prepare(StringDictionary env)
    {
        var so = Path.Combine(Home, "libmodemctl.so");
        var old = env["LD_PRELOAD"];
        env["LD_PRELOAD"] = string.IsNullOrEmpty(old) ? so : so + ":" + old;
        env["LOCPATH"] = Path.Combine(Home, "locale");
        env["LC_ALL"] = "en_US.ISO-8859-1";
    }

    /// <summary>True when this process runs as Prepare sets it up.</summary>
    public static bool ProcessPrepared =>
        Encoding.Default.CodePage == 1252 && File.ReadAllText("/proc/self/maps").Contains("libmodemctl.so");

    /// <summary>
    /// For a test that opens a stand-in line: in a prepared process it returns False and the test goes
    /// on; otherwise it runs that one test in a prepared child xunit process, throws with the child's
    /// output if it failed, and returns True (the test then returns).
    /// </summary>
    public static bool RerunPrepared(MethodBase test)
    {
        if (ProcessPrepared) return false;
        var runner = Environment.GetCommandLineArgs()[0];
        if (!runner.EndsWith("xunit.console.exe", StringComparison.OrdinalIgnoreCase))
            runner = Path.Combine(Environment.GetEnvironmentVariable("HOME"),
                ".nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe");
        var assembly = new Uri(test.DeclaringType.Assembly.CodeBase).LocalPath;
        var name = test.DeclaringType.FullName + "." + test.Name;
        var psi = new ProcessStartInfo("mono", $"\"{runner}\" \"{assembly}\" -method \"{name}\" -parallel none -noshadow -nologo")
        {
            UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true,
            WorkingDirectory = Path.GetDirectoryName(assembly)
        };
        Prepare(psi.EnvironmentVariables);
        using (var p = Process.Start(psi))
        {
            var err = p.StandardError.ReadToEndAsync();
            var output = p.StandardOutput.ReadToEndAsync();
            if (!p.WaitForExit(180000))
            {
                p.Kill();
                throw new TimeoutException("In a prepared process " + name + " did not end in 180 s.");
            }
            p.WaitForExit();
            if (p.ExitCode != 0 || !output.Result.Contains("Total: 1, Errors: 0, Failed: 0"))
                throw new Exception("In a prepared process " + name + " failed:\n" + output.Result + err.Result);
        }
        return true;
    }

    // ---- a device stand-in's program ----

    /// <summary>
    /// Main of a device stand-in: "PORT [-- command args...]". Opens the line under PORT, lets device
    /// start its answer loop, then runs the command (prepared, see Prepare) and ends with it, or serves
    /// until killed.
    /// </summary>
    public static int Serve(string[] args, Action<SerialLine> device)
    {
        if (args.Length < 1 || args[0] == "--")
        {
            Console.Error.WriteLine("usage: PORT [-- command args...]");
            return 2;
        }
        using (var line = Open(args[0]))
        {
            device(line);
            int dash = Array.IndexOf(args, "--");
            if (dash < 0 || dash == args.Length - 1)
            {
                Console.WriteLine("Line ready: " + line.PortPath + " -> " + line.SlavePath);
                Thread.Sleep(Timeout.Infinite);
            }
            var psi = new ProcessStartInfo(args[dash + 1],
                string.Join(" ", args.Skip(dash + 2).Select(a => a.Contains(" ") ? "\"" + a + "\"" : a)))
            { UseShellExecute = false };
            Prepare(psi.EnvironmentVariables);
            using (var p = Process.Start(psi))
            {
                p.WaitForExit();
                return p.ExitCode;
            }
        }
    }

    static int Main(string[] args) => Serve(args, line => line.Start(line.Write));
}
