// Stand-in for the download server that the Updater reaches at http://download.example/: serves
// the files under a folder over HTTP on 127.0.0.1, and nothing else. Clients reach it as their
// HTTP proxy, so a request line may carry the whole address; only its path is used.
// Usage: DownloadServer.exe FOLDER PORTFILE (the port it listens on is written to PORTFILE).
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

static class Program
{
    static void Main(string[] args)
    {
        string root = args[0];
        TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        File.WriteAllText(args[1], ((IPEndPoint)listener.LocalEndpoint).Port.ToString());
        while (true)
        {
            TcpClient client = listener.AcceptTcpClient();
            ThreadPool.QueueUserWorkItem(_ => Serve(client, root));
        }
    }

    static void Serve(TcpClient client, string root)
    {
        using (client)
        using (NetworkStream stream = client.GetStream())
        {
            StreamReader reader = new StreamReader(stream, Encoding.ASCII);
            string[] request = (reader.ReadLine() ?? "").Split(' ');
            while (!string.IsNullOrEmpty(reader.ReadLine())) { }
            string path = request.Length > 1 ? new Uri(new Uri("http://download.example/"), request[1]).AbsolutePath : "/";
            string file = Path.Combine(root, Uri.UnescapeDataString(path).TrimStart('/'));
            string status = File.Exists(file) ? "200 OK" : "404 Not Found";
            byte[] body = File.Exists(file) ? File.ReadAllBytes(file) : Encoding.ASCII.GetBytes(status);
            byte[] head = Encoding.ASCII.GetBytes("HTTP/1.0 " + status + "\r\nContent-Length: " + body.Length + "\r\nConnection: close\r\n\r\n");
            stream.Write(head, 0, head.Length);
            stream.Write(body, 0, body.Length);
        }
    }
}
