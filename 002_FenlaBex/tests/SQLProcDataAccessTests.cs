using System.Data;
using FenlaBex;
using Xunit;

public class SQLProcDataAccessTests
{
    /// <summary>
    /// xUnit builds a new test class instance per test, so each test gets its own access object and
    /// its own WhereParam.
    /// </summary>
    private readonly SQLProcDataAccess access = new SQLProcDataAccess(Database.ConnectionString);

    /// <summary>
    /// Each column carries its SQL type and key flag, marked valid, beside the usual name and .NET
    /// type.
    /// </summary>
    private static BaseDataColumn Column(string name, System.Type type, SqlDbType sqlType, bool key)
    {
        BaseDataColumn column = new BaseDataColumn();
        column.ColumnName = name;
        column.DataType = type;
        column.ColumnSqlDbType = sqlType;
        column.IsKeyColumn = key;
        column.IsValidColumn = true;
        return column;
    }

    // The table as a page builds it: the key, a name and a price.
    private static DataSet Goods(string table)
    {
        DataSet ds = new DataSet();
        DataTable t = ds.Tables.Add(table);
        t.Columns.Add(Column("id", typeof(int), SqlDbType.Int, true));
        t.Columns.Add(Column("name", typeof(string), SqlDbType.NVarChar, false));
        t.Columns.Add(Column("price", typeof(decimal), SqlDbType.Money, false));
        return ds;
    }

    /// <summary>
    /// id is an IDENTITY key, so inserted rows leave it null and the server assigns 1, 2, 3 and so
    /// on.
    /// </summary>
    private static void Create(string table)
    {
        DataAccess.ExecuteSql("CREATE TABLE " + table + " (id INT IDENTITY(1,1) PRIMARY KEY, name nvarchar(50), price money)");
    }

    [Fact]
    public void InsertUpdateAndDeleteWriteTheDataSet()
    {
        Create("Book");
        DataSet ds = Goods("Book");
        ds.Tables[0].Rows.Add(null, "红楼梦", 30m);
        ds.Tables[0].Rows.Add(null, "水浒传", 25m);
        Assert.True(access.InsertObjectData(ds));
        // money columns print with four decimals, so 30m reads back as 30.0000.
        Assert.Equal("红楼梦,30.0000;水浒传,25.0000;", Rows("SELECT name, price FROM Book ORDER BY id"));

        // Reloaded from the table so the rows carry their real ids and Unchanged states before the
        // edit.
        ds = Goods("Book");
        Assert.True(access.GetDataSet(ds));
        ds.Tables[0].Rows[1]["price"] = 20m;
        Assert.True(access.UpdateObjectData(ds));
        Assert.Equal("红楼梦,30.0000;水浒传,20.0000;", Rows("SELECT name, price FROM Book ORDER BY id"));

        // Delete only marks the row, and DeleteObjectData writes that deletion.
        ds.Tables[0].Rows[0].Delete();
        Assert.True(access.DeleteObjectData(ds));
        Assert.Equal("水浒传,20.0000;", Rows("SELECT name, price FROM Book ORDER BY id"));
    }

    [Fact]
    public void ARelationInsertsTheParentThenItsChildrenWithItsNewID()
    {
        Create("Orders");
        // Two old lines with orderid 0 already exist, so the later filter orderid > 0 sees only
        // the lines this test inserts.
        DataAccess.ExecuteSql("CREATE TABLE OrderLine (id INT IDENTITY(1,1) PRIMARY KEY, orderid int, item nvarchar(20)); INSERT INTO OrderLine (orderid, item) VALUES (0, 'old'); INSERT INTO OrderLine (orderid, item) VALUES (0, 'old')");
        DataSet ds = Goods("Orders");
        DataTable lines = ds.Tables.Add("OrderLine");
        lines.Columns.Add(Column("id", typeof(int), SqlDbType.Int, true));
        lines.Columns.Add(Column("orderid", typeof(int), SqlDbType.Int, false));
        lines.Columns.Add(Column("item", typeof(string), SqlDbType.NVarChar, false));
        ds.Tables[0].PrimaryKey = new DataColumn[] { ds.Tables[0].Columns["id"] };
        ds.Relations.Add(ds.Tables[0].Columns["id"], lines.Columns["orderid"]);
        // -1 is a temporary parent key that the children point to through the relation, until the
        // insert gives the real id.
        ds.Tables[0].Rows.Add(-1, "order", 9m);
        lines.Rows.Add(null, -1, "pen");
        lines.Rows.Add(null, -1, "ink");

        ds.Tables[0].TableName = "NoOrders";
        // The renamed parent table does not exist, so the insert fails with -1. The rows keep
        // their Added state, and the next call inserts them again.
        Assert.Equal(-1, access.InsertRelationDataSet(ds));
        ds.Tables[0].TableName = "Orders";
        // The empty Orders table gives the parent id 1, and both children are written with orderid
        // 1.
        Assert.Equal(1, access.InsertRelationDataSet(ds));
        Assert.Equal("1,pen;1,ink;", Rows("SELECT orderid, item FROM OrderLine WHERE orderid > 0 ORDER BY id"));
    }

    [Fact]
    public void WhereParamAndPagingSelectRows()
    {
        Create("Car");
        DataAccess.ExecuteSql("INSERT INTO Car (name, price) VALUES ('a', 1); INSERT INTO Car (name, price) VALUES ('b', 2); INSERT INTO Car (name, price) VALUES ('c', 3); INSERT INTO Car (name, price) VALUES ('d', 4); INSERT INTO Car (name, price) VALUES ('e', 5)");
        // The text is placed after WHERE, so it can carry an ORDER BY as well. Prices above 1,
        // newest id first, give e, d, c and b.
        access.WhereParam = "price > 1 order by id desc";
        DataSet ds = Goods("Car");
        Assert.True(access.GetDataSet(ds));
        Assert.Equal("e,d,c,b", Names(ds));
        Assert.Equal("price > 1 order by id desc", access.WhereParam);

        // Procedure used by the paging call. It skips pageindex * pagesize rows, so its page index
        // counts from 0.
        DataAccess.ExecuteSql(@"CREATE PROCEDURE GetPagingRecord @ordertype bit, @pageindex int, @pagesize int, @keyfield varchar(100),
            @strwhere varchar(4000), @tablename varchar(100), @fieldlist varchar(4000), @orderfield varchar(100)
            AS
            DECLARE @sql varchar(8000);
            SET @sql = 'SELECT ' + @fieldlist + ' FROM ' + @tablename
                + CASE WHEN @strwhere <> '' THEN ' WHERE ' + @strwhere ELSE '' END
                + ' ORDER BY ' + @orderfield + CASE WHEN @ordertype = 1 THEN ' DESC' ELSE ' ASC' END
                + ' OFFSET ' + CAST(@pageindex * @pagesize AS varchar(10)) + ' ROWS FETCH NEXT ' + CAST(@pagesize AS varchar(10)) + ' ROWS ONLY';
            EXEC (@sql)");
        access.WhereParam = "price > 1 order by price desc";
        ds = Goods("Car");
        int count;
        // Page size 3, page 2 over the ordered rows e, d, c, b leaves only b on this page, while
        // count reports all 4 matching rows.
        Assert.True(access.GetPageDataSet(ds, 3, 2, out count));
        Assert.Equal("b", Names(ds));
        Assert.Equal(4, count);
        Assert.Equal("price > 1 order by price desc", access.WhereParam);
    }

    [Fact]
    public void SqlHelpersAnswerAndErrorsReachTheLog()
    {
        Create("Pen");
        Assert.True(access.ExecuteSqlNoneReturn("INSERT INTO Pen (name, price) VALUES ('blue', 2)"));
        Assert.Equal("1", access.GetOneValue("SELECT COUNT(*) FROM Pen"));
        Assert.Equal("blue", access.GetDataView("SELECT name FROM Pen")[0]["name"]);

        Assert.False(access.ExecuteSqlNoneReturn("DELETE FROM MissingPen"));
        Assert.Contains("MissingPen", Database.ErrorLog());
        DataSet missing = Goods("MissingCar");
        missing.Tables[0].Rows.Add(null, "car", 1m);
        Assert.False(access.InsertObjectData(missing));
        Assert.Contains("MissingCar", Database.ErrorLog());
        // AcceptChanges turns the failed Added row into Unchanged, so the price edit makes it
        // Modified and forces an UPDATE against the missing table.
        missing.AcceptChanges();
        missing.Tables[0].Rows[0]["price"] = 2m;
        Assert.False(access.UpdateObjectData(missing));
        // A later statement still succeeds, so the failed calls left the access object usable.
        Assert.True(access.ExecuteSqlNoneReturn("INSERT INTO Pen (name, price) VALUES ('red', 3)"));
    }

    private static string Names(DataSet ds)
    {
        string[] names = new string[ds.Tables[0].Rows.Count];
        for (int i = 0; i < names.Length; i++)
            names[i] = (string)ds.Tables[0].Rows[i]["name"];
        return string.Join(",", names);
    }

    /// <summary>
    /// Each row is its values joined with commas and closed by a semicolon, for example
    /// "红楼梦,30.0000;".
    /// </summary>
    private static string Rows(string sql)
    {
        string text = "";
        foreach (DataRow row in DataAccess.dataTable(sql).Rows)
            text += string.Join(",", row.ItemArray) + ";";
        return text;
    }
}
