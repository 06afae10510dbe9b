// Stand-in for an SMTP mail server (the mail host MelroTec sends through): listens on 127.0.0.1,
// takes any login (AUTH LOGIN or PLAIN), and stores each message it receives as N.eml in a folder,
// headed by X-Sink-From and X-Sink-To lines with the envelope sender and recipients.
//   mono SmtpSink.exe PORT FOLDER [-- command args...]   (serves until the command ends, or until killed)
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

public sealed class SmtpSink : IDisposable
{
    readonly TcpListener listener;
    readonly string folder;
    int count;

    public int Port => ((IPEndPoint)listener.LocalEndpoint).Port;
    /// <summary>Paths of the stored messages, in arrival order.</summary>
    public List<string> Messages { get; } = new List<string>();

    public SmtpSink(int port, string folder)
    {
        this.folder = Path.GetFullPath(folder);
        Directory.CreateDirectory(this.folder);
        listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        new Thread(Accept) { IsBackground = true, Name = "SmtpSink" }.Start();
    }

    void Accept()
    {
        while (true)
        {
            TcpClient client;
            try { client = listener.AcceptTcpClient(); }
            catch (Exception) { return; }
            new Thread(() => Session(client)) { IsBackground = true }.Start();
        }
    }

    void Session(TcpClient client)
    {
        using (client)
        using (var stream = client.GetStream())
        {
            var reader = new StreamReader(stream, Encoding.ASCII);
            var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
            string from = null;
            var to = new List<string>();
            writer.WriteLine("220 localhost SMTP sink ready");
            try
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    var verb = line.Split(' ')[0].ToUpperInvariant();
                    switch (verb)
                    {
                        case "EHLO":
                            writer.WriteLine("250-localhost");
                            writer.WriteLine("250-AUTH LOGIN PLAIN");
                            writer.WriteLine("250 8BITMIME");
                            break;
                        case "HELO": writer.WriteLine("250 localhost"); break;
                        case "AUTH":
                            if (line.ToUpperInvariant().StartsWith("AUTH LOGIN"))
                            {
                                writer.WriteLine("334 VXNlcm5hbWU6");
                                reader.ReadLine();
                                writer.WriteLine("334 UGFzc3dvcmQ6");
                                reader.ReadLine();
                            }
                            else if (line.Split(' ').Length < 3)
                            {
                                writer.WriteLine("334 ");
                                reader.ReadLine();
                            }
                            // Whatever follows AUTH, and whatever lines come back for the username
                            // and password, this stub answers 235. An SMTP server that checks
                            // logins answers 535 to credentials it rejects.
                            writer.WriteLine("235 Authenticated");
                            break;
                        case "MAIL":
                            from = Address(line);
                            to.Clear();
                            writer.WriteLine("250 OK");
                            break;
                        case "RCPT":
                            if (from == null) { writer.WriteLine("503 MAIL first"); break; }
                            to.Add(Address(line));
                            writer.WriteLine("250 OK");
                            break;
                        case "DATA":
                            if (to.Count == 0) { writer.WriteLine("503 RCPT first"); break; }
                            writer.WriteLine("354 End data with <CR><LF>.<CR><LF>");
                            var body = new StringBuilder();
                            // If the connection ends before the lone "." line arrives, this stub
                            // still stores whatever body it has read. An SMTP server accepts a
                            // message only once that terminating line has been received.
                            while ((line = reader.ReadLine()) != null && line != ".")
                                body.Append(line.StartsWith(".") ? line.Substring(1) : line).Append("\r\n");
                            Store(from, to, body.ToString());
                            from = null;
                            writer.WriteLine("250 OK stored");
                            break;
                        case "RSET": from = null; to.Clear(); writer.WriteLine("250 OK"); break;
                        case "NOOP": writer.WriteLine("250 OK"); break;
                        case "QUIT": writer.WriteLine("221 Bye"); return;
                        default: writer.WriteLine("502 Command not implemented"); break;
                    }
                }
            }
            catch (IOException) { }
        }
    }

    static string Address(string line)
    {
        int open = line.IndexOf('<'), close = line.IndexOf('>');
        return open >= 0 && close > open ? line.Substring(open + 1, close - open - 1) : line.Substring(line.IndexOf(':') + 1).Trim();
    }

    void Store(string from, List<string> to, string message)
    {
        lock (Messages)
        {
            var path = Path.Combine(folder, (++count) + ".eml");
            File.WriteAllText(path, "X-Sink-From: " + from + "\r\nX-Sink-To: " + string.Join(", ", to) + "\r\n" + message, Encoding.ASCII);
            Messages.Add(path);
        }
    }

    public void Dispose() => listener.Stop();

    static int Main(string[] args)
    {
        if (args.Length < 2 || !int.TryParse(args[0], out int port))
        {
            Console.Error.WriteLine("usage: SmtpSink.exe PORT FOLDER [-- command args...]");
            return 2;
        }
        using (var sink = new SmtpSink(port, args[1]))
        {
            int dash = Array.IndexOf(args, "--");
            if (dash < 0 || dash == args.Length - 1)
            {
                Console.WriteLine("SMTP sink on 127.0.0.1:" + sink.Port + ", storing in " + args[1]);
                Thread.Sleep(Timeout.Infinite);
            }
            var psi = new ProcessStartInfo(args[dash + 1],
                string.Join(" ", args.Skip(dash + 2).Select(a => a.Contains(" ") ? "\"" + a + "\"" : a))) { UseShellExecute = false };
            using (var p = Process.Start(psi))
            {
                p.WaitForExit();
                Console.WriteLine("SMTP sink stored " + sink.Messages.Count + " message(s) in " + args[1]);
                return p.ExitCode;
            }
        }
    }
}
