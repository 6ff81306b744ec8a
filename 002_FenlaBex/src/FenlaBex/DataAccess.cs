/*
 * Wraps ADO.NET for SQL Server in static helpers that run text SQL or stored procedures against
 * one process-wide connection string and return row counts, scalars, readers, DataSets, DataTables
 * or a DataView. Most helpers open a fresh connection per call inside using and catch only
 * SqlException. They hand that exception to ErrorLog and return whatever default or partly filled
 * result they hold instead of rethrowing. dataReader is the exception: it leaves the connection
 * open for the returned reader and rethrows. Every helper but ExecuteSql first rejects null or
 * empty SQL or procedure names with SqlNullException, before any connection opens.
 * connectionString must be set before the first call.
 */
using System;
using System.Web;
using System.Data;
using System.Data.SqlClient;

namespace FenlaBex
{
	public class DataAccess
	{	
		/// <summary>
		/// Process-wide switch shared by all callers and read only by dataReader. When true (the
		/// default), closing the returned reader also closes its connection.
		/// </summary>
		private static bool _mustCloseConnection = true;
		public static bool mustCloseConnection
		{
			set{_mustCloseConnection = value;}
			get{return _mustCloseConnection;}
		}

		private static string _connectionString = string.Empty;
		
		/// <summary>
		/// Each call builds its SqlConnection from the value current at that moment, so changing it
		/// affects every later call from any caller.
		/// </summary>
		public static string connectionString
		{
			set
			{
				_connectionString = value;
			}
			get
			{
				if(_connectionString == string.Empty)
				{
					return "";
				}
				return _connectionString;
			}
		}
		
		// 构造方法。
		public DataAccess(){}

		#region ExecuteSql/ExecutePorcedure/ExecuteScalar/ExecuteSqlWithTransaction
		/// <summary>
		/// 直接执行SQL语句
		/// </summary>
		/// <param name="sqlstr">要执行的SQL语句，相应的参数可以直接写入其中</param>
		/// <returns></returns>
		public static int ExecuteSql(string sqlstr)
		{
			// Stays 0 when a SqlException is logged, so a failed statement returns the same value
			// as one that touched no rows.
			int result=0;
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection=conn;
				comm.CommandType=CommandType.Text;
				comm.CommandText=sqlstr;
				try
				{
					conn.Open();
					result=comm.ExecuteNonQuery();
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
					comm.Dispose();
				}	
			}
			return result;
		}	
	
		/// <summary>
		/// 执行预定义存储过程
		/// </summary>
		/// <param name="procName">执行的预定义存储过程名</param>
		/// <param name="coll">所用到的参数列表</param>
		public static void ExecutePorcedure(string procName, SqlParameter[] coll)
		{
			// Builds a fresh connection and command and passes them to the four-argument overload,
			// which opens, runs, closes and disposes them.
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection=conn;
				comm.CommandType=CommandType.StoredProcedure;
				
				ExecutePorcedure(procName,coll,conn,comm);
			}
		}
		
		/// <summary>
		/// 执行预定义存储过程返回一个DataSet
		/// </summary>
		/// <param name="procName">存储过程名称</param>
		/// <param name="coll">参数列表集合</param>
		/// <param name="ds">要返回的数据集</param>
		public static void ExecutePorcedure(string procName, SqlParameter[] coll, ref DataSet ds)
		{
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection=conn;
				comm.CommandType=CommandType.StoredProcedure;

				ExecutePorcedure(procName,coll,conn,comm,ref ds);
			}
		}
		
		/// <summary>
		/// 执行制定连接下的存储过程
		/// </summary>
		/// <param name="procName">预定义存储过程名</param>
		/// <param name="coll">所用到的参数列表</param>
		/// <param name="conn">执行所指定的连接</param>
		/// <param name="comm">执行所指定的命令</param>
		public static void ExecutePorcedure(string procName, SqlParameter[] coll, SqlConnection conn,SqlCommand comm)
		{
			if(procName == null || procName == "")
			{
				throw new SqlNullException();
			}
			try
			{
				// conn must arrive closed, because Open on an already open connection throws
				// InvalidOperationException, which this catch does not handle.
				conn.Open();
				// coll must not be null; an empty array runs the procedure with no parameters.
				for(int i = 0;i<coll.Length;i++)
				{
					comm.Parameters.Add(coll[i]);
				}
            
				comm.CommandType = CommandType.StoredProcedure;
				comm.CommandText = procName;
				// Output values land in the caller's SqlParameter objects, which keep them after
				// the Clear below.
				comm.ExecuteNonQuery();
			}
			catch(SqlException Err)
			{
				ErrorLog err = new ErrorLog();
				err.SaveDataAccessError(Err);
			}
			finally
			{
				// Detaching the parameters lets the caller reuse them, since a SqlParameter still
				// held by one command's collection cannot be added to another.
				comm.Parameters.Clear();
				conn.Close();
				// The caller's command is disposed as well, so it cannot be used again after this
				// call.
				comm.Dispose();
			}
		}
		
		/// <summary>
		/// 执行指定连接下的预定义存储过程并返回DataSet
		/// </summary>
		/// <param name="procName">存储过程名称</param>
		/// <param name="coll">参数列表</param>
		/// <param name="conn">指定的连接</param>
		/// <param name="comm">指定的命令</param>
		/// <param name="ds">要返回的数据集</param>
		public static void ExecutePorcedure(string procName, SqlParameter[] coll, SqlConnection conn,SqlCommand comm, ref DataSet ds)
		{
			if(procName == null || procName == "")
			{
				throw new SqlNullException();
			}
			try
			{
				SqlDataAdapter da = new SqlDataAdapter();

				conn.Open();
				for(int i = 0;i<coll.Length;i++)
				{
					comm.Parameters.Add(coll[i]);
				}
            
				comm.CommandType = CommandType.StoredProcedure;
				comm.CommandText = procName;

				// conn is already open, so Fill leaves it open and the finally closes it.
				da.SelectCommand = comm;
				// ds must be non-null; the result tables are added to what it already holds.
				da.Fill(ds);
			}
			catch(SqlException Err)
			{
				ErrorLog err = new ErrorLog();
				err.SaveDataAccessError(Err);
			}
			finally
			{
				comm.Parameters.Clear();
				conn.Close();
				comm.Dispose();
			}
		}

		/// <summary>
		/// 执行一条计算查询结果语句，返回查询结果（object）。
		/// </summary>
		/// <param name="sqlstr">计算查询结果语句</param>
		/// <returns>查询结果（object）</returns>
		public static object ExecuteScalar(string sqlstr)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}
			// Starts as a bare object, not null, and a logged SqlException returns that object. A
			// successful query returns the first column of the first row, null when there are no
			// rows, or DBNull for a null value.
			object show = new object();
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection=conn;
				comm.CommandType=CommandType.Text;
				try
				{
					conn.Open();
					comm.CommandText=sqlstr;
					show=comm.ExecuteScalar();
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
					comm.Dispose();
				}
			}
			return show;
		}
	
		/// <summary>
		/// 利用事务机制执行SQL(Well,it's safe,but how about efficiency:: )
		/// </summary>
		/// <param name="sqlstr">要运行的sql</param>
		public static void ExecuteSqlWithTransaction(string sqlstr)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}
			using(SqlConnection conn=new SqlConnection(connectionString))
			{
				// Opened outside the try, so a failure to connect escapes as an exception instead
				// of being logged.
				conn.Open();
				SqlTransaction tran=conn.BeginTransaction();
				SqlCommand comm=new SqlCommand();
				comm.Connection=conn;
				comm.Transaction=tran;
				try
				{
					comm.CommandType=CommandType.Text;
					comm.CommandText=sqlstr;
					comm.ExecuteNonQuery();
					tran.Commit();
				}
				catch(SqlException Err)
				{
					// On a SqlException the whole batch in sqlstr is undone and only logged, so
					// the caller sees no error.
					tran.Rollback();
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					tran.Dispose();
					conn.Close();
					comm.Dispose();
				}
			}
		}
		#endregion

		#region dataReader
		
		/// <summary>
		/// datareader 直接取到结果集
		/// </summary>
		/// <param name="sqlstr" type="string"> sql语句</param>
		/// <returns>返回一个DataReader的结果集</returns>
		public static SqlDataReader dataReader(string sqlstr)
		{
			// Stays null unless the ref overload assigns a reader; the caller must close the
			// reader it gets.
			SqlDataReader result = null;
			dataReader(sqlstr,ref result);
			return result;
		}
		/// <summary>
		/// 在结果集中按SQL语句取到DataReader的结果集
		/// </summary>
		/// <param name="sqlstr" type="string"> 要执行的SQL语句</param>
		/// <param name="_dataReader" type="SqlDataReader">要返回的结果集</param>
		public static void dataReader(string sqlstr,ref SqlDataReader _dataReader)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}
			// The connection is not disposed here. Its lifetime is tied to the returned reader, and
			// a failure closes it.
			SqlConnection conn = new SqlConnection(connectionString);
			try
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection = conn;
				comm.CommandText = sqlstr;			
				comm.CommandType = CommandType.Text;
				conn.Open();
				// With CloseConnection, closing the reader closes conn. Otherwise conn stays open
				// after the reader closes, and no reference to it is kept here.
				if (_mustCloseConnection)
				{
					_dataReader = comm.ExecuteReader(CommandBehavior.CloseConnection);
				}
				else
				{
					_dataReader = comm.ExecuteReader();
				}
			}
			catch(SqlException ex)
			{
				// Only a SqlException closes the connection and rethrows. The ref argument is
				// cleared first, so it never holds a reader from an earlier call.
				_dataReader = null;
				conn.Close();
				throw ex;
			}
		}

		#endregion
		#region dataSet
		/// <summary>
		/// 返回一个DataSet的结果集，中间不经过任何处理
		/// </summary>
		/// <param name="sqlstr" type="string">传递的SQL语句</param>
		/// <returns></returns>
		public static DataSet dataSet(string sqlstr)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}

			// After a logged SqlException, the empty or partly filled DataSet is still returned.
			DataSet ds = new DataSet();
			SqlDataAdapter da = new SqlDataAdapter();
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection = conn;
				try
				{
					conn.Open();
					comm.CommandType = CommandType.Text;
					comm.CommandText = sqlstr;

					da.SelectCommand = comm;
					da.Fill(ds);
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
				}	
			}
			return ds;
		}
		/// <summary>
		/// 把数据存储到一个指定的，传递过来的DataSet里面
		/// </summary>
		/// <param name="sqlstr" type="string">执行语句</param>
		/// <param name="ds" type="DataSet">需要存储的DataSet</param>
		public static void dataSet(string sqlstr,ref DataSet ds)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlDataAdapter da = new SqlDataAdapter();
				SqlCommand comm = new SqlCommand();
				comm.Connection = conn;
				try
				{
					conn.Open();
					comm.CommandType = CommandType.Text;
					comm.CommandText = sqlstr;

					da.SelectCommand = comm;
					// ds must be non-null here; unlike dataTable's ref overload, nothing creates
					// one.
					da.Fill(ds); 
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
				}	
			}	
		}
		#endregion
		#region dataTable
		/// <summary>
		/// 返回一个DataTable
		/// </summary>
		/// <param name="sqlstr" type="string">要执行的SQL语句</param>
		/// <returns>要返回的Datatable</returns>
		public static DataTable dataTable(string sqlstr)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}

			SqlDataAdapter da = new SqlDataAdapter();
			DataTable dt = new DataTable();
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection = conn;
				try
				{
					conn.Open();
					comm.CommandType = CommandType.Text;
					comm.CommandText = sqlstr;
					da.SelectCommand = comm;
					da.Fill(dt);
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
				}	
			}
			return dt;
		}

		/// <summary>
		/// 把数据存储到一个指定的，传递过来的Datatable里面
		/// </summary>
		/// <param name="sqlstr"  type="string">SQL语句</param>
		/// <param name="dt"  type="DataTable">要存储数据的Datatable</param>
		public static void dataTable(string sqlstr,ref DataTable dt)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}
			if(dt == null)
			{
				// The new table reaches the caller through ref.
				dt = new DataTable();
			}
			SqlDataAdapter da = new SqlDataAdapter();
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection = conn;
				try
				{
					conn.Open();
					comm.CommandType = CommandType.Text;
					comm.CommandText = sqlstr;
					da.SelectCommand = comm;
					da.Fill(dt);
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
				}	
			}
		}

		/// <summary>
		/// 通过调用存储过程返回dataTable
		/// </summary>
		/// <param name="procName">存储过程名</param>
		/// <param name="parameters">参数集合</param>
		/// <returns></returns>
		public static DataTable dataTable(string procName, SqlParameterCollection parameters)
		{
			if(procName == null || procName == "" )
			{
				throw new SqlNullException();
			}

			SqlDataAdapter da = new SqlDataAdapter();
			DataTable dt = new DataTable();
			using(SqlConnection conn = new SqlConnection(connectionString))
			{
				SqlCommand comm = new SqlCommand();
				comm.Connection = conn;
				try
				{
					comm.Parameters.Clear();
					comm.CommandType = CommandType.StoredProcedure;
					comm.CommandText = procName;
					foreach(SqlParameter item in parameters)
					{
						// Each parameter is cloned because one already in the caller's collection
						// cannot join a second SqlParameterCollection. Output values therefore
						// stay on the clones and are not copied back.
						SqlParameter pinput = (SqlParameter)((ICloneable)item).Clone();
						comm.Parameters.Add(pinput);
					}
					// Opened only after the parameters are in place; Fill then leaves the open
					// connection for the finally to close.
					conn.Open();
					da.SelectCommand = comm;
					da.Fill(dt);
				}
				catch(SqlException Err)
				{
					ErrorLog err = new ErrorLog();
					err.SaveDataAccessError(Err);
				}
				finally
				{
					conn.Close();
				}	
			}
			return dt;
		}
		#endregion 

		#region dataView
		/// <summary>
		/// 返回一个DataView 
		/// </summary>
		/// <param name="sqlstr" type="string">要执行的SQL语句</param>
		/// <returns>返回的结果</returns>
		public static DataView dataView(string sqlstr)
		{
			if(sqlstr == null || sqlstr == "" )
			{
				throw new SqlNullException();
			}
			DataView dv = new DataView();
			DataSet ds = new DataSet();
			dataSet(sqlstr,ref ds);
			// Takes the first result table, so the query must yield at least one result set or
			// Tables[0] throws.
			dv = ds.Tables[0].DefaultView;
			return dv;
		}
		#endregion
	}

	/// <summary>
	/// Thrown by DataAccess for a null or empty SQL text or procedure name; its constructors write
	/// a message to the current HTTP response.
	/// </summary>
	public class SqlNullException:System.ApplicationException
	{
		ErrorLog err = new ErrorLog();
		
		public SqlNullException()
		{
			// The default text reaches the response through a separate instance's message
			// constructor; this exception itself is built without that message.
			new SqlNullException("DataAccess类中静态成员 参数不能为空。可能是sqlstr =null");
		}
		// 带消息的构造方法
		public SqlNullException(string message)
		{
			try
			{
				// HttpContext.Current is null outside a web request, and the rethrow lets that
				// failure escape the constructor.
				System.Web.HttpContext.Current.Response.Write(message);
			}
			catch
			{
				throw;
			}
		}
		// 带有自定义的Exception的构造方法
		public SqlNullException(SqlException e)
		{
			try
			{
				System.Web.HttpContext.Current.Response.Write(e.Message);
			}
			catch
			{
				throw;
			}
		}
	}
}
