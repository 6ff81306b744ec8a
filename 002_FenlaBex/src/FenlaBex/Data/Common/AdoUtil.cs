using System;
using System.Reflection;
using System.Data;
using System.Data.SqlClient;

using FenlaBex.Data.Common;

namespace FenlaBex.Data.Common
{
    /// <summary>
    /// AdoUtil 是数据库操作助手,该类是个抽象类,并且提供一个获取具体DbUtil类的静态方法Create;
    /// DbUtil类继承于AdoUtil,主要负责数据库相关操作
    /// </summary>
    public abstract class AdoUtil
    {
        #region 日期方法
        /// <summary>
        /// 格式化日期字符串，去除多余的部分
        /// </summary>
        /// <param name="dateValue"></param>
        /// <returns></returns>
        public abstract string FormatDateString(string dateValue);

        /// <summary>
        /// 从日期型字段获取年份
        /// </summary>
        /// <param name="dateField">日期型字段名</param>
        /// <returns>年份</returns>
        public abstract string DatePartYear(string dateField);
        /// <summary>
        /// 从日期型字段获取月份
        /// </summary>
        /// <param name="dateField">日期型字段名</param>
        /// <returns>月份</returns>
        public abstract string DatePartMonth(string dateField);
        /// <summary>
        /// 从日期型字段获取天（日）
        /// </summary>
        /// <param name="dateField">日期型字段名</param>
        /// <returns>天（日）</returns>
        public abstract string DateParDay(string dateField);

        #endregion
        #region 主键，外键，检查 方法

        /// <summary>
        /// 获取所有主键的表名，该表名为：PKTable，
        /// 约束名为：PKConstraint，
        /// 主键字段名为：KeyCol1
        /// </summary>
        /// <returns></returns>
        public abstract DataTable GetPKConstraint();
        /// <summary>
        /// 获取所有外键的名字
        /// </summary>
        /// <returns></returns>
        public abstract DataTable GetFKConstraint();
        /// <summary>
        /// 禁用主键约束
        /// </summary>
        /// <param name="pkTableName">主键表名</param>
        /// <param name="pkConstraint">主键约束</param>
        public abstract void DisablePKConstraint(string pkTableName, string pkConstraint);
        /// <summary>
        /// 禁用外键约束
        /// </summary>
        /// <param name="fkTableName">外键表名</param>
        /// <param name="fkConstraint">外键约束</param>
        public abstract void DisableFKConstraint(string fkTableName, string fkConstraint);
        /// <summary>
        /// 启用开启主键约束
        /// </summary>
        ///<param name="pkTableName"></param>
        ///<param name="pkConstraint"></param>
        ///<param name="pkField"></param>
        public abstract void EnablePKConstraint(string pkTableName, string pkConstraint, string pkField);

        /// <summary>
        /// 启用外键约束
        /// </summary>
        ///<param name="fkTableName"></param>
        ///<param name="fkConstraint"></param>
        ///<param name="fkField"></param>
        ///<param name="pkTableName"></param>
        ///<param name="pkField"></param>
        public abstract void EnableFKConstraint(string fkTableName, string fkConstraint, string fkField, string pkTableName, string pkField);
        /// <summary>
        /// 删除主键约束
        /// </summary>
        ///<param name="pkTableName"></param>
        ///<param name="pkConstraint"></param>
        public abstract void DropPKConstraint(string pkTableName, string pkConstraint);
        /// <summary>
        ///  删除外键约束
        /// </summary>
        ///<param name="fkTableName"></param>
        ///<param name="fkConstraint"></param>
        public abstract void DropFKConstraint(string fkTableName, string fkConstraint);

        /// <summary>
        /// 创建主键约束
        /// </summary>
        ///<param name="pkTableName"></param>
        ///<param name="pkConstraint"></param>
        ///<param name="pkField"></param>
        public abstract void CreatePKConstraint(string pkTableName, string pkConstraint, string pkField);
        /// <summary>
        /// 创建外键约束
        /// </summary>
        ///<param name="fkTableName"></param>
        ///<param name="fkConstraint"></param>
        ///<param name="fkField"></param>
        ///<param name="pkTableName"></param>
        ///<param name="pkField"></param>
        public abstract void CreateFKConstraint(string fkTableName, string fkConstraint, string fkField, string pkTableName, string pkField);
        #endregion

        #region 序列 号 方法
        /// <summary>
        /// 取下一个序列号
        /// </summary>
        /// <param name="seqName">序列对象的名称</param>
        /// <returns>下一个序列号</returns>
        public abstract object NextIncreaseID(string seqName);
        #endregion

        #region 构造结构 方法

        /// <summary>
        /// 获取所有表的名称，该字段名为：TABLE_NAME
        /// </summary>
        /// <returns></returns>
        public abstract DataTable GetTableNames();

        /// <summary>
        /// 获取所有表和视图的注释
        /// </summary>
        /// <returns>
        /// table_name:表名
        /// comments：表注释
        /// </returns>
        public abstract DataTable GetTableComments();

        /// <summary>
        /// 获取指定表的注释
        /// </summary>
        /// <param name="tableName">表名</param>
        /// <returns>表注释</returns>
        public abstract string GetTableComments(string tableName);

        /// <summary>
        /// 获取指定表的所有字段，该字段名为：column_name
        /// </summary>
        /// <param name="tableName">表名</param>
        /// <returns>获取指定表的所有字段，该字段名为：column_name</returns>
        public abstract DataTable GetFieldNames(string tableName);

        /// <summary>
        /// 获取所有表的字段注释
        /// </summary>
        /// <returns>
        /// table_name:表名
        /// column_name:字段名
        /// comments:注释
        /// </returns>
        public abstract DataTable GetFieldComments();

        /// <summary>
        /// 获取指定表的所有字段的注释
        /// </summary>
        /// <param name="tableName">表名</param>
        /// <returns>
        /// table_name:表名
        /// column_name:字段名
        /// comments:注释
        /// </returns>
        public abstract DataTable GetFieldComments(string tableName);

        /// <summary>
        /// 获取指定表的指定字段的注释
        /// </summary>
        /// <returns></returns>
        public abstract string GetFieldComments(string tableName, string fieldName);
        #endregion
        #region 视图(view) 方法
        /// <summary>
        /// 判断是否存在指定名称的视图
        /// </summary>
        /// <param name="viewName">视图名称</param>
        /// <returns>是否存在</returns>
        public abstract bool ExistView(string viewName);
        /// <summary>
        /// 取出所有视图名称
        /// </summary>
        /// <returns>视图名称</returns>
        public abstract DataTable GetViewNames();
        /// <summary>
        /// 获取指定名称的视图文本
        /// </summary>
        /// <param name="viewName">视图名称</param>
        /// <returns>视图文本</returns>
        public abstract string GetViewText(string viewName);
        /// <summary>
        /// Implementations that also provide CreateView call DropView first, so an existing view of
        /// that name is replaced rather than colliding.
        /// </summary>
        public abstract void DropView(string viewName);
        /// <summary>
        /// viewText is run as a complete statement, not as the query after "as"; GetViewText
        /// returns text in that form.
        /// </summary>
        public abstract void CreateView(string viewName, string viewText);
        #endregion
        #region 存储过程(procedure)方法
        /// <summary>
        /// 取出所有的存储过程名称
        /// </summary>
        /// <returns>所有的存储过程名称</returns>
        public abstract DataTable GetProcedureNames();
        /// <summary>
        /// 获取存储过程的文本
        /// </summary>
        /// <param name="procedureName">存储过程名称</param>
        /// <returns>存储过程文本</returns>
        public abstract string GetProcedureText(string procedureName);
        /// <summary>
        /// CreateProcedure in an implementation calls this before running the new text.
        /// </summary>
        public abstract void DropProcedure(string procedureName);
        /// <summary>
        /// procedureText must be a full statement; GetProcedureText returns text that already
        /// begins with "create or replace".
        /// </summary>
        public abstract void CreateProcedure(string procedureName, string procedureText);

        #endregion

        #region 函数方法
        /// <summary>
        /// 取出所有函数名称
        /// </summary>
        /// <returns></returns>
        public abstract DataTable GetFunctionNames();
        /// <summary>
        /// 获取函数文本
        /// </summary>
        /// <param name="functionName">函数名</param>
        /// <returns></returns>
        public abstract string GetFunctionText(string functionName);
        /// <summary>
        /// CreateFunction in an implementation calls this before running the new text.
        /// </summary>
        public abstract void DropFunction(string functionName);
        /// <summary>
        /// functionText must be a full statement; GetFunctionText returns text that already begins
        /// with "create or replace".
        /// </summary>
        public abstract void CreateFunction(string functionName, string functionText);
        #endregion

        #region 触发器方法
        /// <summary>
        /// Returns the trigger name together with the table it belongs to, because EnableTrigger
        /// and DisableTrigger need both.
        /// </summary>
        public abstract DataTable GetTriggerName();
        public abstract void DropTrigger(string triggerName);
        public abstract void CreateTrigger(string triggerName, string triggerText);
        /// <summary>
        /// Takes the table name as well as the trigger name because the statement is issued against
        /// the table.
        /// </summary>
        public abstract void EnableTrigger(string triggerName, string tableName);
        public abstract void DisableTrigger(string triggerName, string tableName);
        #endregion

        /// <summary>
        ///AdoUtil 也有自己的工厂方法，用来创建其具体的子类DbUtil对象
        /// </summary>
        /// <returns></returns>
        public static AdoUtil Create()
        {
            // The assembly is loaded by display name, so it must be resolvable by the runtime from
            // the probing path at call time.
            string strAssembly = "FenlaBex";
            string strClass = strAssembly + ".Data.Oracle.DbUtil";
            Assembly asmb = Assembly.Load(strAssembly);
            // CreateInstance needs a public parameterless constructor and returns null when the
            // type name is not found in the assembly.
            object instance = asmb.CreateInstance(strClass);
            // A null result fails this test too, so a missing type and a type that does not derive
            // from AdoUtil both end in the exception below.
            if (instance is AdoUtil)
                return instance as AdoUtil;
            else
                throw new InvalidOperationException(strClass + " 没有继承抽象类 ZendeRio.Console.Data.Common.AdoUtil ");
        }



        #region 是否要求自动增长的“NEXTID”字段允许指定值
        /// <summary>
        /// 设置特定表为ON
        /// 如果要求自动增长的“NEXTID”字段允许指定值，那么这些要求是必须的。 
        /// SET IDENTITY_INSERT WF_TASK ON; 此句必须加在insert语句前
        /// SET IDENTITY_INSERT WF_TASK OFF;此句必须加在insert语句后
        /// </summary>
        /// <param name="tableName"></param>
        public virtual void SetIdentityInsertOn(string tableName)
        {
        }
        /// <summary>
        /// Empty by default; databases that need no identity switch keep this no-op. Call it after
        /// the insert that followed SetIdentityInsertOn.
        /// </summary>
        public virtual void SetIdentityInsertOff(string tableName)
        {
        }
        /// <summary>
        /// Returns the switch as SQL text so callers can put it in the same batch just before the
        /// insert. Empty means nothing needs to be prefixed.
        /// </summary>
        public virtual string GetIdentityInsertOn(string tableName)
        {
            return "";
        }
        /// <summary>
        /// The counterpart placed after the insert. Empty when the database needs no switch.
        /// </summary>
        public virtual string GetIdentityInsertOff(string tableName)
        {
            return "";
        }
        /// <summary>
        /// 格式化特定的表名
        /// </summary>
        /// <param name="tableName"></param>
        public virtual string FormatTableName(string tableName)
        {
            // Returns the name unchanged by default. Subclasses can override it to add quoting or
            // a prefix that their database requires.
            return tableName;
        }
        #endregion
    }
}
