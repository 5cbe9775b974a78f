// Stand-in for SQL Server, which these machines lack. It listens on this machine's loopback,
// speaks the part of TDS 7.4 that Mono's System.Data.SqlClient sends, and hands the SQL to SQLite:
// each database it serves is a SQLite file in the data folder, made from the schema when missing.
//
//   SqlServerStandIn --data DIR --schema FILE [--port 1433] [--database iAutoFocus]
//                    [--user sa] [--password paint]
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            var options = new Dictionary<string, string>
            {
                ["--port"] = "1433", ["--database"] = "iAutoFocus", ["--user"] = "sa", ["--password"] = "paint",
                ["--data"] = null, ["--schema"] = null,
            };
            for (int i = 0; i + 1 < args.Length; i += 2)
            {
                if (!options.ContainsKey(args[i])) return Usage();
                options[args[i]] = args[i + 1];
            }
            if (options["--data"] == null || options["--schema"] == null || args.Length % 2 != 0) return Usage();

            Directory.CreateDirectory(options["--data"]);
            string dbFile = Path.Combine(options["--data"], options["--database"] + ".db");
            if (!File.Exists(dbFile))
            {
                using (var conn = new SqliteConnection("Data Source=" + dbFile))
                {
                    conn.Open();
                    using (var cmd = conn.CreateCommand())
                    {
                        cmd.CommandText = File.ReadAllText(options["--schema"]);
                        cmd.ExecuteNonQuery();
                    }
                }
            }

            // Serves one database with one fixed login, unlike SQL Server, which holds many
            // databases and logins; any other database name or credentials fail at login.
            var server = new Server(options["--database"], dbFile, options["--user"], options["--password"]);
            int port = int.Parse(options["--port"]);
            // Listens only on loopback, so other machines cannot connect, whereas SQL Server can
            // accept remote TCP connections.
            var listeners = new List<TcpListener> { new TcpListener(IPAddress.Loopback, port) };
            if (Socket.OSSupportsIPv6) listeners.Add(new TcpListener(IPAddress.IPv6Loopback, port));
            foreach (var listener in listeners)
            {
                try
                {
                    listener.Start();
                }
                catch (SocketException) when (listener.LocalEndpoint.AddressFamily == AddressFamily.InterNetworkV6)
                {
                    continue;
                }
                new Thread(() => Accept(listener, server)) { IsBackground = true }.Start();
            }
            Console.WriteLine("SQL Server stand-in listening on localhost:" + port + ", database " + options["--database"] + " in " + dbFile);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }

        private static void Accept(TcpListener listener, Server server)
        {
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new TdsSession(client, server).Run()) { IsBackground = true }.Start();
            }
        }

        private static int Usage()
        {
            Console.Error.WriteLine("usage: SqlServerStandIn --data DIR --schema FILE [--port 1433] [--database NAME] [--user NAME] [--password TEXT]");
            return 2;
        }
    }

    public class Server
    {
        public readonly string Database;
        public readonly string DatabaseFile;
        public readonly string User;
        public readonly string Password;

        public Server(string database, string databaseFile, string user, string password)
        {
            Database = database;
            DatabaseFile = databaseFile;
            User = user;
            Password = password;
        }
    }
}
