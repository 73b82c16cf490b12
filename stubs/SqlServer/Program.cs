// Stand-in for SQL Server: a small TDS server on 127.0.0.1 that runs the project's T-SQL on SQLite.
// It speaks what Mono's SqlClient needs (PRELOGIN without encryption, LOGIN7, SQL batches, RPC
// sp_executesql) and answers with COLMETADATA, ROW, DONE/DONEPROC and ERROR tokens.
// Usage: SqlServer <port> <database file> <schema file>; the database is built from the schema
// file when the database file does not exist.
using System.Net;
using System.Net.Sockets;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public static class Program
{
    public static void Main(string[] args)
    {
        int port = int.Parse(args[0]);
        var engine = new SqlEngine(args[1], args[2]);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}");
        while (true)
        {
            var client = listener.AcceptTcpClient();
            new Thread(() => new TdsSession(client, engine).Run()) { IsBackground = true }.Start();
        }
    }
}
