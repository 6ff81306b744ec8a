/*
 * Oracle implementation of AdoUtil. It builds Oracle SQL text for date literals and date-part
 * expressions, reads schema metadata from the current user's data dictionary views, and toggles
 * constraints and triggers with ALTER statements. Every database call creates a new DbHelper and
 * runs one statement through it, so DbUtil keeps no fields, connection or state between calls and
 * the methods can be called in any order. Values that go inside quoted SQL literals pass through
 * QuoteValue first, while table, constraint, sequence and trigger names are put into statements as
 * given.
 */
using System;
using System.Data.OracleClient;
using FenlaBex.Data.Common;
using System.Data;


namespace FenlaBex.Data.Oracle
{
    /// <summary>
    /// DbUtil 通过重写它的基类数据库操作助手类AdoUtil中的操作数据的
    /// 相关方法，此类用来专门处理Oracle数据库中的数据操作方法
    /// </summary>
    public class DbUtil : AdoUtil
    {

        /// <summary>
        /// AdoUtil.Create loads the FenlaBex assembly and instantiates this class by its full type
        /// name through Assembly.CreateInstance, which needs this public parameterless constructor.
        /// </summary>
        public DbUtil()
        {
        }

        /// <summary>
        /// 转义 SQL 字符串常量中的单引号
        /// </summary>
        private static string QuoteValue(string value)
        {
            // Doubles every single quote so the value can sit inside a '...' literal, e.g. A'B
            // becomes A''B; null stays null, and string.Format then renders it as nothing, giving
            // ''.
            return value == null ? null : value.Replace("'", "''");
        }

        #region 日期
        /// <summary>
        ///格式化数据库中的日期字段
        /// </summary>
        /// <param name="dateValue"></param>
        /// <returns></returns>
        public override string FormatDateString(string dateValue)
        {
            // An empty SQL literal is returned instead of a TO_DATE call; Oracle treats '' as
            // NULL, so a missing date is stored as NULL.
            if (dateValue == null || dateValue == "")
            {
                return "''";
            }
            // The midnight part is removed before trimming and quoting, so a value of the form
            // "YYYY-MM-DD 00:00:00" becomes plain "YYYY-MM-DD" and takes the date-only branch
            // below.
            dateValue = QuoteValue(dateValue.Replace("00:00:00", "").Trim());
            // Any colon left after stripping means a real time of day remains, so the 24-hour mask
            // with seconds is used; the value must then match that mask exactly or TO_DATE fails
            // in the database.
            if (dateValue.IndexOf(":") != -1)
                return "TO_DATE('" + dateValue + "','YYYY-MM-DD HH24:MI:SS')";
            else
                return "TO_DATE('" + dateValue + "','YYYY-MM-DD')";
        }

        /// <summary>
        /// 从日期型字段获取年份
        /// </summary>
        /// <param name="dateField">日期型字段名</param>
        /// <returns>年份</returns>
        public override string DatePartYear(string dateField)
        {
            // dateField is inserted unquoted, so it may be a column name or any date expression;
            // the result is text, not a number, and starts with a space so it can be appended
            // directly after a keyword.
            return " TO_CHAR(" + dateField + ", 'YYYY')";
        }
        /// <summary>
        /// 从日期型字段获取月份
        /// </summary>
        /// <param name="dateField">日期型字段名</param>
        /// <returns>月份</returns>
        public override string DatePartMonth(string dateField)
        {
            // The 'MM' mask yields a two-digit, zero-padded month such as 03.
            return " TO_CHAR(" + dateField + ", 'MM')";
        }
        /// <summary>
        /// 从日期型字段获取天（日）
        /// </summary>
        /// <param name="dateField">日期型字段名</param>
        /// <returns>天（日）</returns>
        public override string DateParDay(string dateField)
        {
            // The 'DD' mask yields the two-digit day of the month, zero-padded like the month.
            return " TO_CHAR(" + dateField + ", 'DD')";
        }


      
        #endregion
        #region 主键，外键，检查 方法


        /// <summary>
        /// 获取所有主键的表名，该表名为：PKTable
        /// 约束名为：PKConstraint
        /// 主键字段名为：KeyCol1
        /// </summary>
        /// <returns></returns>
        public override System.Data.DataTable GetPKConstraint()
        {
            // Constraint type P selects primary keys owned by the connected user only; KeyCol1 is
            // filled with '' (NULL in Oracle), so only PKTable and PKConstraint carry data.
            string strSql = @"
select table_Name as PKTable,constraint_name as PKConstraint,'' as KeyCol1 from user_constraints where 

Constraint_type='P'
";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);

        }
        /// <summary>
        /// 获取所有外键
        /// </summary>
        /// <returns></returns>
        public override DataTable GetFKConstraint()
        {
            // Constraint type R selects referential (foreign key) constraints; PKTable, KeyCol1
            // and RefCol1 are empty placeholder columns, so only FKTable and FKConstraint carry
            // data.
            string strSql = @"
select ''as PKTable,table_Name as FKTable,constraint_name as FKConstraint,'' as KeyCol1,'' as RefCol1 from 

user_constraints where Constraint_type='R'
";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }

        public override void DisablePKConstraint(string pkTableName, string pkConstraint)
        {
            // Oracle refuses to disable a primary key that an enabled foreign key still
            // references, so the foreign keys returned by GetFKConstraint should be disabled with
            // DisableFKConstraint first.
            string sql = string.Format( "alter table {0} disable constraint {1}", pkTableName, pkConstraint);
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(sql);
        }

        public override void DisableFKConstraint(string fkTableName, string fkConstraint)
        {
            string sql = string.Format("alter table {0} disable constraint {1}", fkTableName, fkConstraint);
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(sql);
        }

        public override void EnablePKConstraint(string pkTableName, string pkConstraint, string pkField)
        {
            // Enabling validates existing rows by default in Oracle, so duplicate or NULL key
            // values in the table make this statement fail.
            string sql = string.Format("alter table {0} enable constraint {1}", pkTableName, pkConstraint);
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(sql);
        }

        public override void EnableFKConstraint(string fkTableName, string fkConstraint, string fkField, string pkTableName, string pkField)
        {
            // The referenced primary key must be enabled before this runs, and Oracle rejects the
            // statement if any child row points to a missing parent; enable primary keys first,
            // then foreign keys.
            string sql = string.Format("alter table {0} enable constraint {1}", fkTableName, fkConstraint);
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(sql);
        }

        public override void DropPKConstraint(string pkTableName, string pkConstraint)
        { }

        public override void DropFKConstraint(string fkTableName, string fkConstraint)
        { }

        public override void CreatePKConstraint(string pkTableName, string pkConstraint, string pkField)
        { }

        public override void CreateFKConstraint(string fkTableName, string fkConstraint, string fkField, string pkTableName, string pkField)
        { }

        #endregion

        #region 序列 号 方法
        public override object NextIncreaseID(string seqName)
        {
            // Selecting NEXTVAL from DUAL returns exactly one row and advances the sequence on
            // every call, so each call consumes a number even if the caller discards it.
            string sql = string.Format("SELECT {0}.NEXTVAL FROM DUAL", seqName);
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteScalar(sql);
        }
        #endregion


        #region 构造结构 方法

        /// <summary>
        /// 获取所有表的名称，该字段名为：TABLE_NAME
        /// </summary>
        /// <returns></returns>
        public override DataTable GetTableNames()
        {
            // USER_TABLES lists only tables owned by the connected user, and unquoted identifiers
            // are stored there in upper case.
            string strSql = @"SELECT TABLE_NAME FROM USER_TABLES";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取所有表的注释
        /// </summary>
        /// <returns>
        /// table_name:表名
        /// comments：表注释
        /// </returns>
        public override DataTable GetTableComments()
        {
            // USER_TAB_COMMENTS covers both tables and views, and comments is NULL for objects
            // that have no comment set.
            string strSql = @"
select table_name,comments
from user_tab_comments
";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取指定表的注释
        /// </summary>
        /// <param name="tableName">表名</param>
        /// <returns>表注释</returns>
        public override string GetTableComments(string tableName)
        {
            string strSql = @"
select comments
from user_tab_comments
where table_name='{0}'
";
            DbHelper dbHelper = new DbHelper();

            // The name is compared exactly, so a lower-case name will not match the upper-case
            // names Oracle stores for unquoted identifiers.
            object x = dbHelper.ExecuteScalar(string.Format(strSql, QuoteValue(tableName)));
            // A missing table gives null from ExecuteScalar and an uncommented one gives DBNull;
            // both return an empty string.
            if ((x != System.DBNull.Value) && (x != null))
            {
                return x.ToString();
            }
            return "";
        }
        /// <summary>
        /// 获取指定表的所有字段，该字段名为：column_name
        /// </summary>
        /// <param name="tableName">表名</param>
        /// <returns>获取指定表的所有字段，该字段名为：column_name</returns>
        public override DataTable GetFieldNames(string tableName)
        {
            // Without ORDER BY the columns come back in whatever order Oracle returns them, and
            // the table name match is case-sensitive.
            string strSql = string.Format(@"SELECT COLUMN_NAME FROM USER_TAB_COLUMNS WHERE TABLE_NAME = '{0}'",QuoteValue(tableName));
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取所有表的字段注释
        /// </summary>
        /// <returns>
        /// table_name:表名
        /// column_name:字段名
        /// comments:注释
        /// </returns>
        public override DataTable GetFieldComments()
        {
            // nvl replaces a missing comment with the column's own name, so an uncommented column
            // ID has comments ID and this column is never NULL.
            string strSql = @"
select table_name,column_name,
nvl(comments ,column_name) as comments
from user_col_comments 
";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取指定表的所有字段的注释
        /// </summary>
        /// <param name="tableName">表名</param>
        /// <returns>
        /// table_name:表名
        /// column_name:字段名
        /// comments:注释
        /// </returns>
        public override DataTable GetFieldComments(string tableName)
        {
            string strSql = @"
select table_name,column_name,
nvl(comments ,column_name) as comments
from user_col_comments 
where 
table_name = '{0}' 
";
            DbHelper dbHelper = new DbHelper();
            // Same nvl fallback as the overload above, restricted to one table whose name must
            // match the stored case exactly.
            return dbHelper.ExecuteDataTable(string.Format(strSql, QuoteValue(tableName)));
        }

        /// <summary>
        /// 获取指定表的指定字段的注释
        /// </summary>
        /// <returns></returns>
        public override string GetFieldComments(string tableName, string fieldName)
        {
            string strSql = @"
select table_name,column_name,
nvl(comments ,column_name) as comments
from user_col_comments 
where 
table_name = '{0}' and
column_name = '{1}'
";
            DbHelper dbHelper = new DbHelper();

            // The comment is read from the comments column of the first row.
            DataTable dt = dbHelper.ExecuteDataTable(string.Format(strSql, QuoteValue(tableName),QuoteValue(fieldName)));
            // Because of the nvl fallback an existing column always has a non-null comment, so an
            // empty string here means no row matched the table and column names.
            object x = dt.Rows.Count > 0 ? dt.Rows[0]["comments"] : null;
            if ((x != System.DBNull.Value) && (x != null))
            {
                return x.ToString();
            }
            return "";
        }
        #endregion


        #region 视图(view) 方法

        /// <summary>
        /// 判断是否存在指定名称的视图
        /// </summary>
        /// <param name="viewName">视图名称</param>
        /// <returns>是否存在</returns>
        public override bool ExistView(string viewName)
        {
            string sql = string.Format(@"SELECT VIEW_NAME FROM USER_VIEWS WHERE VIEW_NAME = '{0}'", QuoteValue(viewName));
            DbHelper dbHelper = new DbHelper();
            // ExecuteScalar yields null only when no row matches, so any returned row means the
            // view exists; the match is case-sensitive.
            return dbHelper.ExecuteScalar(sql) != null;
        }
        /// <summary>
        /// 取出所有视图名称
        /// </summary>
        /// <returns>视图名称</returns>
        public override DataTable GetViewNames()
        {
            // Rows are sorted by name and the column is aliased Name, the same shape
            // GetProcedureNames and GetFunctionNames return.
            string strSql = "SELECT VIEW_NAME as Name FROM USER_VIEWS ORDER BY VIEW_NAME";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取指定名称的视图文本
        /// </summary>
        /// <param name="viewName">视图名称</param>
        /// <returns>视图文本</returns>
        public override string GetViewText(string viewName)
        {
            string sql = @"SELECT Text FROM USER_VIEWS WHERE VIEW_NAME='" + QuoteValue(viewName) + "'";
            DbHelper dbHelper = new DbHelper();
            // The stored query text gets a create or replace view prefix so the result can be run
            // as DDL; here the unescaped viewName is used, and the lookup does not upper-case it
            // as the procedure and function lookups do.
            return "create or replace view " + viewName + " as " + dbHelper.ExecuteScalar(sql).ToString();
        }
        public override void DropView(string viewName)
        { }
        public override void CreateView(string viewName, string viewText)
        {
            // Null, empty or whitespace-only text does nothing; otherwise DropView is called and
            // the text runs as one statement, which for output of GetViewText replaces an existing
            // view.
            if ((viewText != null) && (viewText.Trim() != ""))
            {
                this.DropView(viewName);
                DbHelper dbHelper = new DbHelper();
                dbHelper.ExecuteNonQuery(viewText);
            }
        }

        #endregion

        #region 存储过程(procedure) 方法
        /// <summary>
        /// 取出所有的存储过程名称
        /// </summary>
        /// <returns>所有的存储过程名称</returns>
        public override DataTable GetProcedureNames()
        {
            // Object type PROCEDURE lists standalone procedures only; procedures inside packages
            // have object type PACKAGE and are not included.
            string strSql = @"select object_name as Name from user_objects where object_type='PROCEDURE' order by object_name";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取存储过程的文本
        /// </summary>
        /// <param name="procedureName">存储过程名称</param>
        /// <returns>存储过程文本</returns>
        public override string GetProcedureText(string procedureName)
        {
            string sql = string.Format(@"
select text from USER_SOURCE where type='PROCEDURE' and name=upper('{0}')", QuoteValue(procedureName));
            DbHelper dbHelper = new DbHelper();
            DataTable dt = dbHelper.ExecuteDataTable(sql);
            string ddl = "create or replace ";
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                // Each source line is appended followed by a space after the create or replace
                // prefix, e.g. rows PROCEDURE P1 IS and BEGIN NULL; END; give create or replace
                // PROCEDURE P1 IS BEGIN NULL; END; followed by a trailing space; with no rows only
                // the prefix is returned.
                ddl = ddl + dt.Rows[i][0].ToString() + " ";
            }
            return ddl;
        }
        public override void DropProcedure(string procedureName)
        { }
        public override void CreateProcedure(string procedureName, string procedureText)
        {
            // Same rule as CreateView: blank text is skipped, otherwise DropProcedure is called
            // and the text runs as a single statement.
            if ((procedureText != null) && (procedureText.Trim() != ""))
            {
                this.DropProcedure(procedureName);
                DbHelper dbHelper = new DbHelper();
                dbHelper.ExecuteNonQuery(procedureText);
            }
        }

        #endregion



        #region 函数方法

        /// <summary>
        /// 取出所有函数名称
        /// </summary>
        /// <returns></returns>
        public override DataTable GetFunctionNames()
        {
            // Only standalone functions are listed, sorted and aliased Name like the procedure
            // list.
            string strSql = @"select object_name as Name from user_objects where object_type='FUNCTION' order by object_name";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        /// <summary>
        /// 获取函数文本
        /// </summary>
        /// <param name="functionName">函数名</param>
        /// <returns></returns>
        public override string GetFunctionText(string functionName)
        {
            string sql = string.Format(@"
select text from USER_SOURCE where type='FUNCTION' and name=upper('{0}')", QuoteValue(functionName));
            DbHelper dbHelper = new DbHelper();
            DataTable dt = dbHelper.ExecuteDataTable(sql);
            string ddl = "create or replace ";
            for (int i = 0; i < dt.Rows.Count; i++)
            {
                ddl = ddl + dt.Rows[i][0].ToString() + " ";
            }
            return ddl;
        }
        public override void DropFunction(string functionName)
        { }
        public override void CreateFunction(string functionName, string functionText)
        {
            // Blank text is skipped; otherwise DropFunction is called and the text runs as one
            // statement.
            if ((functionText != null) && (functionText.Trim() != ""))
            {
                this.DropFunction(functionName);
                DbHelper dbHelper = new DbHelper();
                dbHelper.ExecuteNonQuery(functionText);
            }
        }

        #endregion

        #region 触发器方法
        public override DataTable GetTriggerName()
        {
            // Each row pairs a trigger with the table it belongs to, under the aliases TriggerName
            // and TableName.
            string strSql = @"
select trigger_name as TriggerName,table_name as TableName from user_triggers
";
            DbHelper dbHelper = new DbHelper();
            return dbHelper.ExecuteDataTable(strSql);
        }
        public override void DropTrigger(string triggerName)
        { }
        public override void CreateTrigger(string triggerName, string triggerText)
        { }
        public override void EnableTrigger(string triggerName, string tableName)
        {
            // The parameters arrive as trigger then table, but the statement takes the table name
            // first; both are inserted unquoted.
            string sql = string.Format("alter table {0} enable trigger {1}", tableName, triggerName);
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(sql);
        }
        public override void DisableTrigger(string triggerName, string tableName)
        {
            // Same statement shape as EnableTrigger with disable, again table first and trigger
            // second.
            string sql = string.Format("alter table {0} disable trigger {1}", tableName, triggerName);
            DbHelper dbHelper = new DbHelper();
            dbHelper.ExecuteNonQuery(sql);
        }
        #endregion
    }
}
