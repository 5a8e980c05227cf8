// Plain stand-in for the SQL Server host: a TDS 7.4 listener on 127.0.0.1 that accepts
// Microsoft.Data.SqlClient logins and keeps in memory the rows written to it in the plain
// statement shapes of EF Core (Database.cs); every other request gets an empty result.
// At start it loads database.json beside the program: a clean database in its plainest form.
// It holds no procedures, views or other content of the product's database.
using System;
using System.IO;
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
            var database = Database.Load(Path.Combine(AppContext.BaseDirectory, "database.json"));
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            int spid = 50;
            while (true)
            {
                TcpClient client = await listener.AcceptTcpClientAsync();
                int id = ++spid;
                _ = Task.Run(() => new TdsSession(client, (ushort)id, database).Run());
            }
        }
    }
}
