// Stand-in for the program's update server (http://updates.example/download.php, see omron.update UpdateService):
// a small HTTP server on 127.0.0.1 that answers the update protocol from a folder.
// A request GET .../download.php?product=..&productversion=..[&folder=<dir>]&f=<file> is answered with the
// raw body of <folder root>/<dir>/<file> (200), or 404 when there is no such file. The request target may be
// absolute (http://updates.example/download.php?..., as a client sends it to its proxy) or a plain path, so
// the program reaches the stand-in through its proxy setting (host 127.0.0.1, port Port).
// product and productversion are accepted and not used: one folder serves one product.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace UpdateServer
{
    public sealed class Server : IDisposable
    {
        private readonly string m_Ordner;
        private readonly TcpListener m_Listener;
        private readonly Thread m_Thread;

        /// <summary>Starts listening on 127.0.0.1; port 0 picks a free port (see Port).</summary>
        public Server(string p_Ordner, int p_Port = 0)
        {
            m_Ordner = Path.GetFullPath(p_Ordner);
            m_Listener = new TcpListener(IPAddress.Loopback, p_Port);
            m_Listener.Start();
            Port = ((IPEndPoint)m_Listener.LocalEndpoint).Port;
            m_Thread = new Thread(Annehmen) { IsBackground = true };
            m_Thread.Start();
        }

        public int Port { get; private set; }

        public void Dispose()
        {
            m_Listener.Stop();
        }

        private void Annehmen()
        {
            while (true)
            {
                TcpClient client;
                try { client = m_Listener.AcceptTcpClient(); }
                catch (SocketException) { return; }
                catch (ObjectDisposedException) { return; }
                ThreadPool.QueueUserWorkItem(_ => Beantworten(client));
            }
        }

        private void Beantworten(TcpClient p_Client)
        {
            using (p_Client)
            using (var stream = p_Client.GetStream())
            {
                try
                {
                    var reader = new StreamReader(stream, Encoding.ASCII);
                    var anfrage = reader.ReadLine();
                    string zeile;
                    while (!string.IsNullOrEmpty(zeile = reader.ReadLine())) { }
                    if (anfrage == null) return;
                    var teile = anfrage.Split(' ');
                    int status = 400;
                    var inhalt = teile.Length == 3 ? Antwort(teile[0], teile[1], out status) : null;
                    Senden(stream, status, teile[0] == "HEAD" ? null : inhalt, inhalt == null ? 0 : inhalt.Length);
                }
                catch (IOException) { }
            }
        }

        /// <summary>The file a request names, or null with 404/405 (wrong method, path or file).</summary>
        private byte[] Antwort(string p_Methode, string p_Ziel, out int p_Status)
        {
            p_Status = 405;
            if (p_Methode != "GET" && p_Methode != "HEAD") return null;
            p_Status = 404;
            var uri = new Uri(p_Ziel.StartsWith("/") ? "http://localhost" + p_Ziel : p_Ziel);
            if (!uri.AbsolutePath.EndsWith("/download.php", StringComparison.OrdinalIgnoreCase)) return null;
            var parameter = new Dictionary<string, string>();
            foreach (var paar in uri.Query.TrimStart('?').Split('&'))
            {
                var i = paar.IndexOf('=');
                if (i > 0) parameter[Uri.UnescapeDataString(paar.Substring(0, i))] = Uri.UnescapeDataString(paar.Substring(i + 1));
            }
            string datei, ordner;
            if (!parameter.TryGetValue("f", out datei) || string.IsNullOrEmpty(datei)) return null;
            parameter.TryGetValue("folder", out ordner);
            var pfad = Path.GetFullPath(Path.Combine(m_Ordner, (ordner ?? string.Empty).Replace('/', Path.DirectorySeparatorChar), datei));
            if (!pfad.StartsWith(m_Ordner + Path.DirectorySeparatorChar) || !File.Exists(pfad)) return null;
            p_Status = 200;
            return File.ReadAllBytes(pfad);
        }

        private static void Senden(Stream p_Stream, int p_Status, byte[] p_Inhalt, int p_Laenge)
        {
            var text = p_Status == 200 ? "OK" : p_Status == 404 ? "Not Found" : p_Status == 405 ? "Method Not Allowed" : "Bad Request";
            var kopf = string.Format("HTTP/1.1 {0} {1}\r\nContent-Type: application/octet-stream\r\nContent-Length: {2}\r\nConnection: close\r\n\r\n",
                                     p_Status, text, p_Laenge);
            var bytes = Encoding.ASCII.GetBytes(kopf);
            p_Stream.Write(bytes, 0, bytes.Length);
            if (p_Inhalt != null) p_Stream.Write(p_Inhalt, 0, p_Inhalt.Length);
            p_Stream.Flush();
        }

        public static void Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.WriteLine("UpdateServer <folder> [port]");
                return;
            }
            using (var server = new Server(args[0], args.Length > 1 ? int.Parse(args[1]) : 0))
            {
                Console.WriteLine("Update server on 127.0.0.1:{0} serving {1}; set it as the program's proxy. Enter ends.", server.Port, args[0]);
                Console.ReadLine();
            }
        }
    }
}
