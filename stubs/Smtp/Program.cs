// Stand-in for an SMTP mail server: listens on 127.0.0.1 and writes every message it receives into a folder as <guid>.eml.
using System.Net;
using System.Net.Sockets;
using System.Text;

static class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: Smtp <port> <folder>");
            return 2;
        }
        string folder = Path.GetFullPath(args[1]);
        Directory.CreateDirectory(folder);
        var listener = new TcpListener(IPAddress.Loopback, int.Parse(args[0]));
        listener.Start();
        Console.WriteLine("listening on 127.0.0.1:" + args[0]);
        while (true)
        {
            var client = listener.AcceptTcpClient();
            Task.Run(() => Serve(client, folder));
        }
    }

    // One session: greeting, then commands; DATA runs to a line holding only "." (dot-stuffing undone).
    static void Serve(TcpClient client, string folder)
    {
        using (client)
        using (var stream = client.GetStream())
        using (var reader = new StreamReader(stream, Encoding.Latin1))
        using (var writer = new StreamWriter(stream, Encoding.Latin1) { NewLine = "\r\n", AutoFlush = true })
        {
            writer.WriteLine("220 localhost stand-in SMTP");
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                string verb = line.Split(' ')[0].ToUpperInvariant();
                if (verb == "QUIT") { writer.WriteLine("221 bye"); return; }
                // Any command but DATA and QUIT, unknown ones included, gets a success reply, and
                // the envelope addresses are neither checked nor kept, unlike a real SMTP server,
                // which rejects unknown commands.
                if (verb != "DATA") { writer.WriteLine(verb is "EHLO" or "HELO" ? "250 localhost" : "250 OK"); continue; }
                writer.WriteLine("354 end with <CRLF>.<CRLF>");
                var message = new StringBuilder();
                while ((line = reader.ReadLine()) != null && line != ".")
                    message.Append(line.StartsWith("..") ? line.Substring(1) : line).Append("\r\n");
                File.WriteAllText(Path.Combine(folder, Guid.NewGuid() + ".eml"), message.ToString(), Encoding.Latin1);
                writer.WriteLine("250 OK");
            }
        }
    }
}
