// Stand-in for SQL Server: a small TDS 7.4 server on 127.0.0.1 that hands every SQL batch and RPC
// on to PostgreSQL through Npgsql. It answers PRELOGIN without encryption, accepts any LOGIN7,
// translates the T-SQL the project sends (see Translator) and returns each result set with the
// SQL Server column types SqlClient reads (int, bigint, bit, datetime, float, nvarchar, varbinary; smallint goes as tinyint).
// Settings: SQLSTANDIN_PORT (default 1433), SQLSTANDIN_PG (the Npgsql connection string).
using System.Net;
using System.Net.Sockets;
using Npgsql;

namespace SqlServerStandIn;

public static class Program
{
    public static async Task Main()
    {
        int port = int.Parse(Environment.GetEnvironmentVariable("SQLSTANDIN_PORT") ?? "1433");
        string pg = Environment.GetEnvironmentVariable("SQLSTANDIN_PG")
                    ?? "Host=127.0.0.1;Username=evtario;Password=evtario;Database=evtario;Include Error Detail=true";
        using var source = NpgsqlDataSource.Create(pg);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}");
        while (true)
        {
            var client = await listener.AcceptTcpClientAsync();
            _ = Task.Run(() => new Session(client, source).Run());
        }
    }
}
