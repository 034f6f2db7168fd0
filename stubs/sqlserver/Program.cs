// Stands in for Microsoft SQL Server for this project's demo site and tests: listens on
// 127.0.0.1:1433, speaks TDS 7.4 to System.Data.SqlClient and hands each statement on to SQLite.
using System.Net;
using System.Net.Sockets;
using System.Runtime.InteropServices;

namespace SqlServerStandIn;

static class Program
{
    const int Port = 1433;

    static async Task<int> Main(string[] args)
    {
        // One catalog per <name>.sql file beside the program (or in the folder given as argument).
        string dataDir = args.Length > 0 ? args[0] : AppContext.BaseDirectory;
        var catalogs = Catalog.LoadAll(dataDir);
        if (catalogs.Count == 0)
        {
            Console.Error.WriteLine($"No .sql files in {dataDir}");
            return 1;
        }

        var listener = new TcpListener(IPAddress.Loopback, Port);
        try { listener.Start(); }
        catch (SocketException ex)
        {
            Console.Error.WriteLine($"Cannot listen on 127.0.0.1:{Port}: {ex.Message}");
            return 1;
        }

        using var stop = new CancellationTokenSource();
        Action<PosixSignalContext> onSignal = ctx => { ctx.Cancel = true; stop.Cancel(); };
        using var sigTerm = PosixSignalRegistration.Create(PosixSignal.SIGTERM, onSignal);
        using var sigInt = PosixSignalRegistration.Create(PosixSignal.SIGINT, onSignal);

        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{Port} (catalogs: {string.Join(", ", catalogs.Keys)})");
        int spid = 50;
        try
        {
            while (true)
            {
                var client = await listener.AcceptTcpClientAsync(stop.Token);
                var session = new TdsSession(client, catalogs, (ushort)Interlocked.Increment(ref spid));
                new Thread(session.Run) { IsBackground = true, Name = "tds-" + spid }.Start();
            }
        }
        catch (OperationCanceledException) { }
        finally
        {
            listener.Stop();
            foreach (var c in catalogs.Values) c.Dispose();
        }
        Console.WriteLine("SQL Server stand-in stopped");
        return 0;
    }
}
