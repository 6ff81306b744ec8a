using System;
using System.Data;
using FenlaBex;
using FenlaBex.Data;
using FenlaBex.Data.Common;
using Xunit;

public class DataAccessFactoryTests
{
    [Fact]
    public void SqlServerForMSSQLServerAndForAnUnnamedType()
    {
        DatabaseProperty pp = new DatabaseProperty();
        // The test only checks the returned type, so no server needs to listen at this address.
        pp.ConnectionString = "Data Source=127.0.0.1,1;User ID=sa;Password=x";
        pp.DatabaseType = DatabaseType.MSSQLServer;
        Assert.IsType<SQLProcDataAccess>(DataAccessFactory.CreateDataAccess(pp));
        // 42 is not a named DatabaseType, so the factory's fallback for unknown types is SQL
        // Server.
        pp.DatabaseType = (DatabaseType)42;
        Assert.IsType<SQLProcDataAccess>(DataAccessFactory.CreateDataAccess(pp));
    }

    [Fact]
    public void DbHelperRunsItsSqlOnTheDefaultDatabase()
    {
        DatabaseProperty pp = new DatabaseProperty();
        pp.ConnectionString = Database.ConnectionString;
        pp.DatabaseType = DatabaseType.MSSQLServer;
        // This static setting is what the parameterless DbHelper below reads, so it must be
        // assigned first.
        DataAccessFactory.DefaultDatabaseProperty = pp;
        DbHelper helper = new DbHelper();
        helper.ExecuteNonQuery("CREATE TABLE City (name nvarchar(20))");
        helper.ExecuteNonQuery("INSERT INTO City VALUES (N'北京')");
        helper.ExecuteNonQuery("INSERT INTO City VALUES (N'上海')");
        Assert.Equal(2, Convert.ToInt32(helper.ExecuteScalar("SELECT COUNT(*) FROM City")));
        Assert.Equal("上海", helper.ExecuteScalar("SELECT name FROM City WHERE name = N'上海'"));
        // A query that finds no row gives null, not DBNull.
        Assert.Null(helper.ExecuteScalar("SELECT name FROM City WHERE name = N'广州'"));
        DataTable table = helper.ExecuteDataTable("SELECT name FROM City ORDER BY name DESC");
        Assert.Equal("北京", table.Rows[0][0]);
    }

    [Fact]
    public void AdoUtilCreatesTheOracleDbUtil()
    {
        // Create takes no arguments and still returns the Oracle utility class.
        Assert.IsType<FenlaBex.Data.Oracle.DbUtil>(AdoUtil.Create());
    }
}
