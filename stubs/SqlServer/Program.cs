// Stand-in for Microsoft SQL Server, which can't be had on these machines. It speaks SQL Server's
// wire protocol (TDS 7.4) to the schedule web app's SqlClient on 127.0.0.1 and hands every statement
// on to PostgreSQL (through Npgsql), which does the real work.
//
// Settings (environment):
//   SQLSERVER_STANDIN_PORT  port to listen on, on 127.0.0.1 (default 14330)
//   SQLSERVER_STANDIN_PG    Npgsql connection string of the PostgreSQL database
//                           (default Host=127.0.0.1;Port=5432;Username=test2;Password=test2;Database=test2)
// Usage:
//   SqlServer                      serve until killed
//   SqlServer --load-schema FILE   load FILE (SQL Server DDL) into a fresh schema "dbo", then exit
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Npgsql;

namespace SqlServerStandIn
{
    static class Program
    {
        public static string PgConnectionString =>
            Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PG")
            ?? "Host=127.0.0.1;Port=5432;Username=test2;Password=test2;Database=test2";

        static int Main(string[] args)
        {
            if (args.Length == 2 && args[0] == "--load-schema")
            {
                try
                {
                    SqlTranslator.LoadSchema(args[1], PgConnectionString);
                    Console.WriteLine("schema loaded: " + args[1]);
                    return 0;
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine("schema not loaded: " + e.Message);
                    return 1;
                }
            }
            if (args.Length != 0)
            {
                Console.Error.WriteLine("usage: SqlServer [--load-schema FILE]");
                return 2;
            }

            int port = int.Parse(Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_PORT") ?? "14330");
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" + port);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => new TdsSession(client).Run()) { IsBackground = true }.Start();
            }
        }
    }
}
