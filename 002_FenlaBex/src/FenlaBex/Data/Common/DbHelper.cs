using System;
using System.Data.SqlClient;
using System.Data;
namespace FenlaBex.Data.Common
{
    /// <summary>
    /// 数据库操作的简单帮助类
    /// </summary>
    public class DbHelper
    {
        /// <summary>
        /// 基于 SQL 语句获取一个 DataTable 对象
        /// </summary>
        /// <param name="SQL">SQL 语句</param>
        /// <returns>DataTable 对象</returns>
        public DataTable ExecuteDataTable(string SQL)
        {
            // The SQL string is run as given. Callers build it by string formatting and escape
            // string literals themselves.
            return DataAccessFactory.CreateDataAccess().GetDataView(SQL).Table;
        }
        /// <summary>
        /// 执行一个 SQL 命令
        /// </summary>
        /// <param name="SQL">SQL 语句</param>
        public void ExecuteNonQuery(string SQL)
        {
            DataAccessFactory.CreateDataAccess().ExecuteSqlNoneReturn(SQL);
        }

        /// <summary>
        /// 执行一个 SQL 查询
        /// </summary>
        /// <param name="SQL">SQL 语句</param>
        /// <returns>查询结果第一行第一列的值</returns>
        public Object ExecuteScalar(string SQL)
        {
            // No row gives null, a NULL value gives DBNull.Value: callers compare with both.
            DataTable dt = ExecuteDataTable(SQL);
            return dt.Rows.Count == 0 ? null : dt.Rows[0][0];
        }
    }
}
