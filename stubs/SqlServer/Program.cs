// Plain stand-in for the SQL Server host: a TDS 7.4 listener on 127.0.0.1 that accepts
// Microsoft.Data.SqlClient logins and answers every request with an empty result.
// It holds no data of its own: no databases, tables, rows or procedures.
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;

namespace SqlServer
{
    internal static class Program
    {
        private static async Task<int> Main(string[] args)
        {
            int port = 1433;
            if (args.Length > 0 && !int.TryParse(args[0], out port))
            {
                Console.Error.WriteLine("usage: SqlServer [port]");
                return 2;
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port + " (empty results only)");
            int spid = 50;
            while (true)
            {
                TcpClient client = await listener.AcceptTcpClientAsync();
                int id = ++spid;
                _ = Task.Run(() => new TdsSession(client, (ushort)id).Run());
            }
        }
    }
}
