using System.Data;
using System.Data.SqlClient;
using FenlaBex;
using Xunit;

public class DataAccessTests
{
    /// <summary>
    /// Reading Database.ConnectionString runs Database's static constructor, which starts the
    /// server and points DataAccess at it before any test body runs.
    /// </summary>
    public DataAccessTests()
    {
        Assert.NotNull(Database.ConnectionString);
    }

    [Fact]
    public void QueriesReturnTheRowsOfATable()
    {
        DataAccess.ExecuteSql("CREATE TABLE News (id INT IDENTITY(1,1) PRIMARY KEY, title nvarchar(50), hits int)");
        // The result is the sum of rows affected across the batch: 1 + 1 = 2.
        Assert.Equal(2, DataAccess.ExecuteSql("INSERT INTO News (title, hits) VALUES (N'头条', 5); INSERT INTO News (title, hits) VALUES (N'体育', 7)"));

        DataTable table = DataAccess.dataTable("SELECT title, hits FROM News ORDER BY id");
        Assert.Equal(new object[] { "头条", 5 }, table.Rows[0].ItemArray);
        Assert.Equal(new object[] { "体育", 7 }, table.Rows[1].ItemArray);
        DataTable filled = null;
        // The ref overload fills a table even when it is handed null.
        DataAccess.dataTable("SELECT title FROM News WHERE hits > 6", ref filled);
        Assert.Equal("体育", filled.Rows[0][0]);
        Assert.Equal(2, DataAccess.dataSet("SELECT * FROM News").Tables[0].Rows.Count);
        Assert.Equal(2, DataAccess.dataView("SELECT * FROM News").Count);
        // SUM is converted to Int64 so the comparison does not depend on the boxed type the server
        // returns: 5 + 7 = 12.
        Assert.Equal(12L, System.Convert.ToInt64(DataAccess.ExecuteScalar("SELECT SUM(hits) FROM News")));
        using (SqlDataReader reader = DataAccess.dataReader("SELECT title FROM News WHERE hits = 5"))
        {
            Assert.True(reader.Read());
            Assert.Equal("头条", reader.GetString(0));
        }
    }

    [Fact]
    public void ATransactionKeepsBothStatementsOrNeither()
    {
        DataAccess.ExecuteSql("CREATE TABLE Account (name nvarchar(20), amount money)");
        DataAccess.ExecuteSqlWithTransaction("INSERT INTO Account VALUES ('a', 10); INSERT INTO Account VALUES ('b', 20)");
        Assert.Equal(2, DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Account"));

        // The second INSERT fails on a missing table, so the whole transaction is rolled back. The
        // count stays 2 without 'c', and the error is logged instead of thrown.
        DataAccess.ExecuteSqlWithTransaction("INSERT INTO Account VALUES ('c', 30); INSERT INTO NoSuchTable VALUES (1)");
        Assert.Equal(2, DataAccess.ExecuteScalar("SELECT COUNT(*) FROM Account"));
        Assert.Contains("NoSuchTable", Database.ErrorLog());
    }

    [Fact]
    public void AProcedureGivesItsOutputParameterAndRows()
    {
        DataAccess.ExecuteSql("CREATE TABLE Member (name nvarchar(20), age int); INSERT INTO Member VALUES (N'张三', 30); INSERT INTO Member VALUES (N'李四', 40)");
        DataAccess.ExecuteSql("CREATE PROCEDURE MemberAge @name nvarchar(20), @age int OUTPUT AS SELECT @age = age FROM Member WHERE name = @name");
        SqlParameter age = new SqlParameter("@age", SqlDbType.Int);
        age.Direction = ParameterDirection.Output;
        // The Output parameter object passed in is updated after the call, so age.Value holds the
        // age of 李四, which is 40.
        DataAccess.ExecutePorcedure("MemberAge", new SqlParameter[] { new SqlParameter("@name", "李四"), age });
        Assert.Equal(40, age.Value);

        DataAccess.ExecuteSql("CREATE PROCEDURE OlderThan @age int AS SELECT name FROM Member WHERE age > @age");
        DataSet ds = new DataSet();
        DataAccess.ExecutePorcedure("OlderThan", new SqlParameter[] { new SqlParameter("@age", 35) }, ref ds);
        Assert.Equal("李四", ds.Tables[0].Rows[0][0]);
        SqlCommand command = new SqlCommand();
        command.Parameters.AddWithValue("@age", 20);
        // Given a parameter collection, dataTable runs the text as a procedure. Both members, 30
        // and 40, are older than 20, which gives 2 rows.
        Assert.Equal(2, DataAccess.dataTable("OlderThan", command.Parameters).Rows.Count);
    }

    [Fact]
    public void AnErrorReachesTheLogAndAReaderRethrowsIt()
    {
        // A failing statement is logged and reports 0 affected rows instead of throwing.
        Assert.Equal(0, DataAccess.ExecuteSql("UPDATE MissingNews SET hits = 1"));
        Assert.Contains("MissingNews", Database.ErrorLog());
        Assert.Empty(DataAccess.dataTable("SELECT * FROM MissingNews").Rows);
        // Unlike the other helpers, dataReader lets the SqlException reach the caller.
        Assert.Throws<SqlException>(() => DataAccess.dataReader("SELECT * FROM MissingNews"));
    }
}
