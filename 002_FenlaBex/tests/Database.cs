using System;
using System.IO;
using FenlaBex;
using SqlServerStandIn;
using Xunit;

// The tests share one database and one ErrorLog.txt, so they run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The SQL Server stand-in, started once on a free loopback port over a new database file, with
/// DataAccess pointed at it.
/// </summary>
public static class Database
{
    public static readonly string ConnectionString;

    static Database()
    {
        SqlServer server = new SqlServer(0, Path.Combine(Path.GetTempPath(), Path.GetRandomFileName()));
        ConnectionString = "Data Source=127.0.0.1," + server.Port + ";User ID=sa;Password=stand-in";
        DataAccess.connectionString = ConnectionString;
    }

    public static string ErrorLog()
    {
        string log = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt");
        return File.Exists(log) ? File.ReadAllText(log) : "";
    }
}
