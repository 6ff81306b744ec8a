using FenlaBex;
using FenlaBex.Data;
using Xunit;

public class DataAccessFactoryTests
{
    [Fact]
    public void SqlServerForMSSQLServerAndForAnUnnamedType()
    {
        DatabaseProperty pp = new DatabaseProperty();
        pp.ConnectionString = "Data Source=127.0.0.1,1;User ID=sa;Password=x";
        pp.DatabaseType = DatabaseType.MSSQLServer;
        Assert.IsType<SQLProcDataAccess>(DataAccessFactory.CreateDataAccess(pp));
        pp.DatabaseType = (DatabaseType)42;
        Assert.IsType<SQLProcDataAccess>(DataAccessFactory.CreateDataAccess(pp));
    }
}
