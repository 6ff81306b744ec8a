using System;
using System.CodeDom.Compiler;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Reflection;
using DBHelper;
using Microsoft.CSharp;
using Xunit;

public class SPTests
{
    [Fact]
    public void WrappersOfTheDatabaseProceduresAreWrittenAndCompiled()
    {
        SqlConnection connection = new SqlConnection(Database.ConnectionString);
        FenlaBex.DataAccess.ExecuteSql("CREATE TABLE Film (title nvarchar(20), year int); INSERT INTO Film VALUES ('Hero', 2002); INSERT INTO Film VALUES ('Aftershock', 2010)");
        FenlaBex.DataAccess.ExecuteSql("CREATE PROCEDURE FilmsAfter @year int AS SELECT title FROM Film WHERE year > @year");
        FenlaBex.DataAccess.ExecuteSql("CREATE PROCEDURE FilmTitle @year int, @title nvarchar(20) OUTPUT AS SELECT @title = title FROM Film WHERE year = @year");
        // SP reads the procedure list and parameters from the connection, keyed by procedure name.
        SP sp = new SP(connection, new CSharpCodeProvider());
        Assert.True(sp.Names.Contains("FilmsAfter") && sp.Names.Contains("FilmTitle"));
        // An OUTPUT parameter is reported as InputOutput, which is why its wrapper argument is
        // passed by ref.
        Assert.Equal(ParameterDirection.InputOutput, sp.Names["FilmTitle"].Parameters["@title"].Direction);

        string file = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".cs");
        sp.CreateFile("Films", "Procedures", file);
        string code = File.ReadAllText(file);
        // In the generated signature, parameter names lose the @ and gain a _param suffix, after a
        // leading connection and DataTable.
        Assert.Contains("public static int FilmTitle(System.Data.SqlClient.SqlConnection connection, System.Data.DataTable table, int year_param, ref string title_param)", code);

        string dll = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() + ".dll");
        CompilerResults results = sp.Compile("Films", "Procedures", dll);
        Assert.Empty(results.Errors);
        DataTable table = new DataTable();
        object rows = Assembly.LoadFrom(dll).GetType("Films.Procedures").GetMethod("FilmsAfter")
            .Invoke(null, new object[] { connection, table, 2005 });
        // Only Aftershock (2010) is later than 2005, so the wrapper returns 1 and fills the passed
        // table with that single row.
        Assert.Equal(1, rows);
        Assert.Equal("Aftershock", table.Rows[0]["title"]);
        // Reflection writes ref arguments back into this array, so the fourth slot receives the
        // output title. The table slot can be null for this procedure.
        object[] arguments = { connection, null, 2002, "?" };
        Assembly.LoadFrom(dll).GetType("Films.Procedures").GetMethod("FilmTitle").Invoke(null, arguments);
        Assert.Equal("Hero", arguments[3]);

        sp.CreateFile(new[] { "FilmTitle" }, "Films", "Procedures", file);
        code = File.ReadAllText(file);
        Assert.Contains("int year_param, ref string title_param)", code);
        Assert.DoesNotContain("FilmsAfter", code);
        // Writing a subset of procedures does not remove the others from Names.
        Assert.True(sp.Names.Contains("FilmTitle"));
    }
}
