// Stand-in for Microsoft SQL Server: listens on 127.0.0.1, answers the TDS 7.4 client, keeps the data in a SQLite file.
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;
using System.Text;
using Microsoft.Data.Sqlite;

static class Program
{
    public static readonly object DbLock = new();
    public static string ConnectionString;

    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: SqlServer <port> <sqlite-file> [<schema-script>]");
            return 2;
        }
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        int port = int.Parse(args[0]);
        string file = Path.GetFullPath(args[1]);
        ConnectionString = new SqliteConnectionStringBuilder { DataSource = file }.ToString();
        bool isNew = !File.Exists(file) || new FileInfo(file).Length == 0;
        if (isNew && args.Length > 2)
        {
            try { Sql.RunScript(File.ReadAllText(args[2])); }
            catch (Exception e)
            {
                Console.Error.WriteLine("schema script failed: " + e.Message);
                SqliteConnection.ClearAllPools();
                File.Delete(file);
                return 1;
            }
        }

        // Listens on the loopback address only, so other machines cannot connect; SQL Server can
        // listen on any address its configuration names.
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Action<PosixSignalContext> stop = c => { c.Cancel = true; listener.Stop(); };
        using var term = PosixSignalRegistration.Create(PosixSignal.SIGTERM, stop);
        using var intr = PosixSignalRegistration.Create(PosixSignal.SIGINT, stop);
        Console.WriteLine($"listening on 127.0.0.1:{port}");
        int spid = 50;
        try
        {
            while (true)
            {
                var client = listener.AcceptTcpClient();
                var session = new Session(client, (ushort)Interlocked.Increment(ref spid));
                new Thread(session.Run) { IsBackground = true }.Start();
            }
        }
        catch (SocketException) { }
        catch (ObjectDisposedException) { }
        return 0;
    }
}
