/*
 * Oracle implementation of the BaseDataAccess operations over one OracleConnection that each
 * method opens and closes itself. Writes go through the private Update: every table of the DataSet
 * is saved by a data adapter whose insert, update and delete commands a command builder derives
 * from "SELECT * FROM" the table name, all inside one transaction. Reads fill tables by their own
 * names, optionally filtered by WhereParam, and paging adds a COUNT(*) query through GetOneValue.
 * Failures are written to the error log and turned into false, -1 or an empty string rather than
 * thrown, except in GetDataView.
 */
using System;
using System.Data;
using System.Data.OracleClient;

namespace FenlaBex
{
	/// <summary>
	/// The data access object for Oracle. Each table of a DataSet is written through a command
	/// builder over "SELECT * FROM" the table, all tables in one transaction.
	/// </summary>
	public class OracleDataAccess : BaseDataAccess
	{
		/// <summary>
		/// Shared by every method. Each method that opens it closes it in a finally block, so the
		/// connection is closed between calls and the methods must not be nested while it is open.
		/// </summary>
		private OracleConnection dbConnection;
		private WriteLog WriteLog = new WriteLog();
		/// <summary>
		/// Empty by default; GetSelectSql appends it after WHERE only when it is not blank. The
		/// write path ignores it.
		/// </summary>
		private string strCondition = "";
		public override string WhereParam
		{
			get{return strCondition;}
			set{strCondition = value;}
		}

		public OracleDataAccess(string connectionString)
		{
			dbConnection = new OracleConnection(connectionString);
		}

		/// <summary>
		/// Row states decide the statement for each row, so the insert, update and delete entry
		/// points can all share this method. Any failure rolls back every table, is logged, and
		/// returns false.
		/// </summary>
		private bool Update(DataSet myDataSet)
		{
			try
			{
				dbConnection.Open();
				OracleTransaction dsTransaction = dbConnection.BeginTransaction();
				try
				{
					foreach(DataTable dt in myDataSet.Tables)
					{
						OracleDataAdapter dsAdapter = new OracleDataAdapter("SELECT * FROM " + dt.TableName, dbConnection);
						dsAdapter.SelectCommand.Transaction = dsTransaction;
						// The builder is created only for its effect on the adapter, which then
						// generates the write commands from the SELECT's schema.
						new OracleCommandBuilder(dsAdapter);
						dsAdapter.Update(dt);
					}
					dsTransaction.Commit();
				}
				catch
				{
					dsTransaction.Rollback();
					// Rethrown so the outer catch logs it and returns false; the rollback has to
					// happen first while the transaction is still open.
					throw;
				}
				// Runs only after the commit succeeds, so failed rows keep their states and can be
				// written again by a later call.
				myDataSet.AcceptChanges();
				return true;
			}
			catch(Exception ex)
			{
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			finally
			{
				dbConnection.Close();
			}
		}

		public override bool UpdateObjectData(DataSet myDataSet)
		{
			return Update(myDataSet);
		}

		public override bool InsertObjectData(DataSet myDataSet)
		{
			return Update(myDataSet);
		}

		public override int InsertRelationDataSet(DataSet myDataSet)
		{
			// Maps the write result to 0 on success and -1 on failure; nothing here handles
			// parent-child keys separately.
			return Update(myDataSet) ? 0 : -1;
		}

		public override bool DeleteObjectData(DataSet myDataSet)
		{
			return Update(myDataSet);
		}

		private string GetSelectSql(DataTable dt)
		{
			if(strCondition.Trim().Length > 0)
			{
				return "SELECT * FROM " + dt.TableName + " WHERE " + strCondition;
			}
			return "SELECT * FROM " + dt.TableName;
		}

		/// <summary>
		/// intPageNum is the page size and intPageIndex is 1-based. For example, size 3 and page 2
		/// give a start record of (2 - 1) * 3 = 3, so rows 4 to 6 are filled. With several tables,
		/// intRecordCount keeps the count of the last one.
		/// </summary>
		public override bool GetPageDataSet(DataSet myDataSet, int intPageNum, int intPageIndex, out int intRecordCount)
		{
			intRecordCount = 0;
			try
			{
				foreach(DataTable dt in myDataSet.Tables)
				{
					OracleDataAdapter dsAdapter = new OracleDataAdapter(GetSelectSql(dt), dbConnection);
					dsAdapter.Fill(myDataSet, (intPageIndex - 1) * intPageNum, intPageNum, dt.TableName);
					// The filtered SELECT is wrapped as a subquery so the count matches the same
					// rows. GetOneValue opens the connection itself, and this works because Fill
					// has already closed it again.
					intRecordCount = Convert.ToInt32(GetOneValue("SELECT COUNT(*) FROM (" + GetSelectSql(dt) + ")"));
				}
			}
			catch(Exception ex)
			{
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			return true;
		}

		public override bool GetDataSet(DataSet myDateSet)
		{
			try
			{
				foreach(DataTable dt in myDateSet.Tables)
				{
					// Fill opens and closes the closed connection by itself, which is why this
					// method never calls Open.
					new OracleDataAdapter(GetSelectSql(dt), dbConnection).Fill(myDateSet, dt.TableName);
				}
			}
			catch(Exception ex)
			{
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			return true;
		}

		/// <summary>
		/// Unlike the other readers, it has no try block, so errors reach the caller. The view is
		/// over the first result table.
		/// </summary>
		public override DataView GetDataView(string strSql)
		{
			DataSet ds = new DataSet();
			new OracleDataAdapter(strSql, dbConnection).Fill(ds);
			return ds.Tables[0].DefaultView;
		}

		public override string GetOneValue(string strSql)
		{
			try
			{
				dbConnection.Open();
				// ExecuteScalar's result is turned into a string, so a numeric count comes back as
				// text, for example "1".
				return Convert.ToString(new OracleCommand(strSql, dbConnection).ExecuteScalar());
			}
			catch(Exception ex)
			{
				WriteLog.WriteErrLog(ex.ToString());
				return "";
			}
			finally
			{
				dbConnection.Close();
			}
		}

		public override bool ExecuteSqlNoneReturn(string strSql)
		{
			try
			{
				dbConnection.Open();
				// True when the provider reports zero or more affected rows, so an UPDATE that
				// matches nothing, giving 0, still counts as success.
				return new OracleCommand(strSql, dbConnection).ExecuteNonQuery() > -1;
			}
			catch(Exception ex)
			{
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			finally
			{
				dbConnection.Close();
			}
		}
	}
}
