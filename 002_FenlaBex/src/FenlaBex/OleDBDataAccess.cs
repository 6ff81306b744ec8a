/*
 * Maps DataTables whose columns are BaseDataColumn objects onto an OLE DB database by building
 * INSERT, UPDATE, DELETE and paged or full SELECT text from column flags. The writing methods open
 * the one shared connection, store a transaction in dsTransaction, loop over the DataSet's tables
 * while handing each built command to the shared adapter, then commit or roll back, close, and on
 * success call AcceptChanges. The builders reuse cached command fields: each one clears the
 * parameters and replaces the text. All builders read the WhereParam text, so it must be set
 * before a call, and it stays set for later ones. Failures are logged and reported as false, -1 or
 * an empty string.
 */
using FenlaBex;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Web;
namespace FenlaBex
{
	public class OleDBDataAccess : BaseDataAccess
	{
		/// <summary>
		/// Raw SQL filter set through WhereParam. When empty, update and delete builders make their
		/// WHERE from key columns. The select builders split off a trailing "order by" part.
		/// </summary>
		private string strCondition = "";
		/// <summary>
		/// Shared by every operation. Dispose sets it to null, and the public methods test that
		/// null to throw ObjectDisposedException.
		/// </summary>
		private OleDbDataAdapter dsAdapter;
		/// <summary>
		/// Set by each write method and read by OnRowUpdated, so the identity query runs inside the
		/// same transaction as the row insert.
		/// </summary>
		private OleDbTransaction dsTransaction;
		private OleDbConnection dbConnection;
		/// <summary>
		/// One select command serves both the paged and the full select builder, so each call
		/// overwrites the text the other set.
		/// </summary>
		private OleDbCommand selectCommand;
		private OleDbCommand updateCommand;
		private OleDbCommand InsertCommand;
		private OleDbCommand deleteCommand;
		/// <summary>
		/// Identity value last read by OnRowUpdated. InsertRelationDataSet writes it into the
		/// parent and child key columns and returns it.
		/// </summary>
		private int intAutoID = 0;
		private DBConfigration myDBConfigration = new DBConfigration();
		private WriteLog WriteLog = new WriteLog();
		private CommonFuction CommonFuction = new CommonFuction();

		public OleDBDataAccess()
		{
			dsAdapter = new OleDbDataAdapter();
			// Connection string comes from DBConfigration. The connection is created closed and
			// opened only by the methods that use it.
			dbConnection = new OleDbConnection(myDBConfigration.GetConnString());
		}

		public OleDBDataAccess(string connectionString)
		{
			dsAdapter = new OleDbDataAdapter();
			dbConnection = new OleDbConnection(connectionString);
		}

	
		public void Dispose()
		{
			// dispose of managed and unmanaged resources
			this.Dispose(true);
			GC.SuppressFinalize(true);
		
		}
		/// <summary>
		/// Disposes the adapter's select command and that command's connection, then the adapter. A
		/// second call does nothing because dsAdapter is already null.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposing) 
				return;

			if (dsAdapter != null) 
			{
				if (dsAdapter.SelectCommand != null) 
				{
					if (dsAdapter.SelectCommand.Connection != null) 
					{
						dsAdapter.SelectCommand.Connection.Dispose();
					}

					dsAdapter.SelectCommand.Dispose();
				}
				
				dsAdapter.Dispose();
				dsAdapter = null;
			}
		}

		private OleDbCommand GetUpdateByIdCommand(DataTable myTable)
		{
			string strUpdateTable = " UPDATE " ;
			string strUpdateParam = "";
			string strKeyField = "";
			if (strCondition.Trim().Length > 0)
			{
				
				strUpdateParam  = " WHERE (" + strCondition + ") ";
				strKeyField = "";
				strKeyField = CommonFuction.GetKeyField(myTable);
				myTable.Columns.Remove(strKeyField);
			}
			else
			{
				strUpdateParam = " WHERE ";
			}
			strUpdateTable += myTable.TableName + " SET ";
			if (updateCommand == null)
			{
				updateCommand = new OleDbCommand(strUpdateTable, dbConnection);
			}

			OleDbParameterCollection cmdParmsCol = updateCommand.Parameters;
			updateCommand.Parameters.Clear();
			bool blnNoSet = true;
			bool blnNoWhere = true;
			

			foreach( BaseDataColumn myColumn in myTable.Columns )
			{
				if (!CommonFuction.GetColumnIsNull(myTable,myColumn))
				{					
					if (myColumn.IsKeyColumn)
					{
						if (blnNoWhere)
						{
							strUpdateParam = strUpdateParam +  myColumn.ColumnName + " = @" + myColumn.ColumnName;
							blnNoWhere = false;
						}
						else
						{
							strUpdateParam = strUpdateParam + " AND " + myColumn.ColumnName + " = @" + myColumn.ColumnName;
						}
					}
					else
					{
						if (blnNoSet)
						{
							strUpdateTable = strUpdateTable + myColumn.ColumnName + " = @" + myColumn.ColumnName;
							blnNoSet = false;
						}
						else
						{
							strUpdateTable = strUpdateTable + ", " + myColumn.ColumnName + " = @" + myColumn.ColumnName;
						}

						cmdParmsCol.Add(new OleDbParameter("@" + myColumn.ColumnName, myColumn.ColumnSqlDbType));
						cmdParmsCol["@" + myColumn.ColumnName].SourceColumn = myColumn.ColumnName;


					}
				}
			}
			// Key parameters are added in a second pass, after all SET parameters. OleDb binds
			// parameters by position, and the key placeholders come after the SET ones in the
			// text.
			foreach( BaseDataColumn myColumn in myTable.Columns)
			{
				if (myColumn.IsKeyColumn)
				{
					cmdParmsCol.Add(new OleDbParameter("@" + myColumn.ColumnName, myColumn.ColumnSqlDbType));
					cmdParmsCol["@" + myColumn.ColumnName].SourceColumn = myColumn.ColumnName;

				}
			}

			updateCommand.CommandType = CommandType.Text;
			updateCommand.CommandText = strUpdateTable  +  strUpdateParam;
			// Writes the generated statement to the error log on every build, not only when an
			// error occurs.
			WriteLog.WriteErrLog(updateCommand.CommandText);

			return updateCommand;
		}

		/// <summary>
		/// Each table's modified rows are written with its own generated update command under one
		/// transaction. An exception in any table rolls back every table.
		/// </summary>
		public override bool UpdateObjectData(DataSet myDataSet)
		{
			if(dsAdapter == null)
			{
				throw new System.ObjectDisposedException(this.GetType().FullName);
			}
			
			try
			{				
				dbConnection.Open();
				try
				{
					dsTransaction = dbConnection.BeginTransaction();
				}
				catch(Exception e)
				{
					// The connection is closed here because this early return happens before the
					// try whose finally closes it.
					dbConnection.Close();
					WriteLog.WriteErrLog(e.ToString());
					return false;
				}
				
				try
				{
					foreach(DataTable myTable in myDataSet.Tables)
					{
						dsAdapter.UpdateCommand= GetUpdateByIdCommand(myTable);
						dsAdapter.UpdateCommand.Transaction = dsTransaction;
						dsAdapter.Update(myDataSet,myTable.TableName);
					}
					dsTransaction.Commit();
				}
				catch(Exception e)
				{
					dsTransaction.Rollback();
					WriteLog.WriteErrLog(e.ToString());
					return false;
				}
				finally
				{
					dbConnection.Close();
				}
				// Runs only after a commit. On failure the rows keep their pending state, so the
				// caller can retry.
				myDataSet.AcceptChanges();
				return true;
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return false;
			}
			
		}
		private OleDbCommand GetInsertCommand(DataTable myTable)
		{
			string strInsertTable = " INSERT INTO " ;
			string strInsertParam = " VALUES ( " ; 
			strInsertTable += myTable.TableName ;
			if (InsertCommand == null)
			{
				InsertCommand = new OleDbCommand(strInsertTable, dbConnection);
			}
			OleDbParameterCollection cmdParmsCol = InsertCommand.Parameters;
			InsertCommand.Parameters.Clear();
			bool blnNoSet = true;
			string strKeyField = "";
			strKeyField = CommonFuction.GetKeyField(myTable);


			foreach( BaseDataColumn myColumn in myTable.Columns )
			{
				
				if (!CommonFuction.GetColumnIsNull(myTable,myColumn))
				{
					if (myColumn.ColumnName != strKeyField)
					{
						if (!myColumn.AutoIncrement)
						{
							if (blnNoSet)
							{
								strInsertTable = strInsertTable + " (" + myColumn.ColumnName;
								strInsertParam = strInsertParam + "@" + myColumn.ColumnName;	
								blnNoSet = false;
							}
							else
							{
								strInsertTable = strInsertTable + ", " + myColumn.ColumnName ;
								strInsertParam = strInsertParam + ",@" + myColumn.ColumnName ;	
							}


							cmdParmsCol.Add(new OleDbParameter("@" + myColumn.ColumnName, myColumn.ColumnSqlDbType));
							cmdParmsCol["@" + myColumn.ColumnName].SourceColumn = myColumn.ColumnName;

						}
					}
				}
			}

			
			InsertCommand.CommandType = CommandType.Text ;
			InsertCommand.CommandText = strInsertTable + ") " + strInsertParam + " )";

			return InsertCommand;
		}

		public override bool InsertObjectData(DataSet myDataSet)
		{			
			// The lock keeps two inserts on the same instance from sharing dsTransaction and
			// InsertCommand at once.
			lock(this)
			{
			if(dsAdapter == null)
			{
				throw new System.ObjectDisposedException(this.GetType().FullName);
			}
			
			try
			{				
				dbConnection.Open();
				try
				{
					dsTransaction = dbConnection.BeginTransaction();
				}
				catch(Exception e)
				{
					WriteLog.WriteErrLog(e.ToString());
					dbConnection.Close();
					return false;
				}
				
				try
				{
					// The AutoCreatID hook runs inside the open transaction before any row is
					// inserted. A false result rolls back and stops the insert.
					if (!AutoCreatID(myDataSet,dsTransaction))
					{
						dsTransaction.Rollback();
						return false ;
					}

					foreach(DataTable myTable in myDataSet.Tables)
					{
						
						dsAdapter.InsertCommand= GetInsertCommand(myTable);
						dsAdapter.InsertCommand.Transaction = dsTransaction;
						dsAdapter.Update(myDataSet,myTable.TableName);



					}
					
					dsTransaction.Commit();
				}
				catch(Exception e)
				{
					dsTransaction.Rollback();
					WriteLog.WriteErrLog(e.ToString());
					return false;
				}			
				finally
				{
					dbConnection.Close();
				}
				myDataSet.AcceptChanges();
				return true;
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return false;
			}
			}
			
		}
		/// <summary>
		/// Returns true and changes nothing. A derived class can override it to fill key values
		/// using the given open transaction.
		/// </summary>
		protected virtual bool AutoCreatID(DataSet dataSet,OleDbTransaction myTransaction) 
		{
			return true ;
		}
		/// <summary>
		/// Uses only Relations[0]. It inserts the parent rows first while capturing each new
		/// identity, then inserts the child rows with their foreign key set to the last captured
		/// value. On success it returns that value, and on failure it returns -1. If the DataSet
		/// has no relation, the Relations[0] lookup throws inside the transaction, which is rolled
		/// back, giving -1.
		/// </summary>
		public override int InsertRelationDataSet(DataSet myDataSet)
		{
			lock(this)
			{
			if (dsAdapter == null)
			{
				throw new System.ObjectDisposedException(this.GetType().FullName);
			}

			try
			{				
				dbConnection.Open();
				try
				{
					dsTransaction = dbConnection.BeginTransaction();
				}
				catch(Exception e)
				{
					WriteLog.WriteErrLog(e.ToString());
					dbConnection.Close();
					return -1;
				}
				
				try
				{
					DataTable dtParent = myDataSet.Relations[0].ParentTable;
					dsAdapter.InsertCommand= GetInsertCommand(dtParent);
					dsAdapter.InsertCommand.Transaction = dsTransaction;


					string TableName = "";

					
					// The handler is attached only for the parent update, so child inserts do not
					// overwrite intAutoID.
					dsAdapter.RowUpdated += new System.Data.OleDb.OleDbRowUpdatedEventHandler(OnRowUpdated);
					TableName = myDataSet.Relations[0].ParentTable.TableName;
					dsAdapter.Update(myDataSet,TableName);
					dsAdapter.RowUpdated -= new System.Data.OleDb.OleDbRowUpdatedEventHandler(OnRowUpdated);


					DataTable dtChild = myDataSet.Relations[0].ChildTable;
					// This must follow the parent update because GetInsertRelationCommand copies
					// intAutoID into the rows as it builds the command.
					dsAdapter.InsertCommand = GetInsertRelationCommand(myDataSet.Relations[0]);
					dsAdapter.InsertCommand.Transaction = dsTransaction;
					TableName = myDataSet.Relations[0].ChildTable.TableName;
					dsAdapter.Update(myDataSet,TableName);


					
					dsTransaction.Commit();
				}
				catch(Exception e)
				{
					WriteLog.WriteErrLog(e.ToString());
					dsTransaction.Rollback();
					return -1;
				}
				finally
				{
					// Removing a handler that is no longer attached does nothing, so this repeat
					// of the earlier removal only matters when the parent update threw.
					dsAdapter.RowUpdated -= new System.Data.OleDb.OleDbRowUpdatedEventHandler(OnRowUpdated);
					dbConnection.Close();
				}
				myDataSet.AcceptChanges();

				return intAutoID;
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return -1;
			}
			}
		
		 
		}

		protected void OnRowUpdated(object sender, OleDbRowUpdatedEventArgs e)
		{
			OleDbCommand cmd = new OleDbCommand("select @@IDENTITY", dbConnection);
			cmd.Transaction = dsTransaction;
			if (e.StatementType == StatementType.Insert)
			{
				intAutoID = Convert.ToInt32(cmd.ExecuteScalar());
			}
		}

		/// <summary>
		/// Writes intAutoID into the first parent row's key and into every child row's foreign key.
		/// Only the first column of each key constraint is used. It then builds a child INSERT like
		/// GetInsertCommand, except the key field is not excluded, because the foreign key value
		/// must be inserted.
		/// </summary>
		private OleDbCommand GetInsertRelationCommand(DataRelation myRelation)
		{
			DataTable parentTable = myRelation.ParentTable;
			string strParentKey = myRelation.ParentKeyConstraint.Columns[0].ColumnName;
			DataTable childTable = myRelation.ChildTable;
			string strChildKey = myRelation.ChildKeyConstraint.Columns[0].ColumnName;
			parentTable.Rows[0][strParentKey] = intAutoID;
			// Accepting changes on the parent leaves its new key value unchanged, so the already
			// inserted parent is not picked up again as a modified row.
			parentTable.AcceptChanges();

			for( int i = 0; i < childTable.Rows.Count; i=i+1)
			{
				childTable.Rows[i][strChildKey] = intAutoID ;
			}
			string strInsertTable = " INSERT INTO " ;
			string strInsertParam = " VALUES ( " ; 
			strInsertTable += childTable.TableName ;
			if (InsertCommand == null)
			{
				InsertCommand = new OleDbCommand(strInsertTable, dbConnection);
			}
			OleDbParameterCollection cmdParmsCol = InsertCommand.Parameters;
			InsertCommand.Parameters.Clear();
			bool blnNoSet = true;


			foreach( BaseDataColumn myColumn in childTable.Columns )
			{
				
				if (!CommonFuction.GetColumnIsNull(childTable,myColumn))
				{
					if (!myColumn.AutoIncrement)
					{
						if (blnNoSet)
						{
							strInsertTable = strInsertTable + " (" + myColumn.ColumnName;
							strInsertParam = strInsertParam + "@" + myColumn.ColumnName;	
							blnNoSet = false;
						}
						else
						{
							strInsertTable = strInsertTable + ", " + myColumn.ColumnName ;
							strInsertParam = strInsertParam + ",@" + myColumn.ColumnName ;	
						}


						cmdParmsCol.Add(new OleDbParameter("@" + myColumn.ColumnName, myColumn.ColumnSqlDbType));
						cmdParmsCol["@" + myColumn.ColumnName].SourceColumn = myColumn.ColumnName;

					}
				}
			}

			
			InsertCommand.CommandType = CommandType.Text ;
			InsertCommand.CommandText = strInsertTable + ") " + strInsertParam + " )";

			return InsertCommand;
		}

		private OleDbCommand GetDeleteByIdCommand(DataTable myTable)
		{
			string strDeleteTable = " DELETE FROM " ;
			strDeleteTable += myTable.TableName ;
			string strDeleteParam = "";
			string strKeyField = "";
			if (strCondition.Trim().Length>0)
			{
				strKeyField = "";
				strKeyField = CommonFuction.GetKeyField(myTable);
				// As in the update builder, the key field is removed from the caller's DataTable
				// when a condition is set.
				myTable.Columns.Remove(strKeyField);
				strDeleteParam = " WHERE (" + strCondition + ") ";
			}
			else
			{
				strDeleteParam = " WHERE ";
				
			}

			if (deleteCommand == null)
			{
				deleteCommand = new OleDbCommand(strDeleteTable, dbConnection);
			}

			OleDbParameterCollection cmdParmsCol = deleteCommand.Parameters;
			deleteCommand.Parameters.Clear();

			bool blnNoWhere = true;

			foreach( BaseDataColumn myColumn in myTable.Columns )
			{
				if (myColumn.IsKeyColumn)
				{
					if (blnNoWhere)
					{
						strDeleteParam = strDeleteParam + myColumn.ColumnName + " = @" + myColumn.ColumnName;
						blnNoWhere = false;
					}
					else
					{
						strDeleteParam = strDeleteParam + " And " + myColumn.ColumnName + " = @" + myColumn.ColumnName;
					}
					cmdParmsCol.Add(new OleDbParameter("@" + myColumn.ColumnName, myColumn.ColumnSqlDbType));
					cmdParmsCol["@" + myColumn.ColumnName].SourceColumn = myColumn.ColumnName;
				}
			}

			deleteCommand.CommandType = CommandType.Text;
			deleteCommand.CommandText = strDeleteTable + strDeleteParam;

			return deleteCommand;
		}
	
		/// <summary>
		/// The adapter runs the delete command only for rows the caller has marked Deleted. All
		/// tables share one transaction.
		/// </summary>
		public override bool DeleteObjectData(DataSet myDataSet)
		{
			if(dsAdapter == null)
			{
				throw new System.ObjectDisposedException(this.GetType().FullName);
			}
			
			try
			{
				dbConnection.Open();				
				try
				{
					dsTransaction = dbConnection.BeginTransaction();
				}
				catch(Exception e)
				{
					WriteLog.WriteErrLog(e.ToString());
					dbConnection.Close();
					return false;
				}
				
				try
				{
					foreach(DataTable myTable in myDataSet.Tables)
					{
						
						dsAdapter.DeleteCommand= GetDeleteByIdCommand(myTable);
						dsAdapter.DeleteCommand.Transaction = dsTransaction;
						dsAdapter.Update(myDataSet,myTable.TableName);
						

					}
					
					dsTransaction.Commit();
				}
				catch(Exception e)
				{
					WriteLog.WriteErrLog(e.ToString());
					dsTransaction.Rollback();
					return false;
				}
				finally
				{
					dbConnection.Close();
				}

				myDataSet.AcceptChanges();
				return true;
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return false;
			}
			
		}
		/// <summary>
		/// Raw text is joined into the generated SQL as it is. It is never cleared, so it applies
		/// to every later call on this instance.
		/// </summary>
		public override string WhereParam
		{
			set {strCondition= value;}
			get { return strCondition;}
		}
		/// <summary>
		/// Pages with TOP and NOT IN. Page 3 of size 10, condition "Age&gt;1", key Id and table T
		/// give " select top 10 Id, Name from T WHERE (Id not in (select top 20 Id from T where
		/// (Age&gt;1) )) and (Age&gt;1)". Page 1 skips the NOT IN subquery. The WHERE part is built
		/// only when a valid key column is reached. strSqlCount returns a matching count query.
		/// </summary>
		public OleDbCommand GetPageSelectCommand(int intPageNum,int intPageIndex,DataTable myTable,out string strSqlCount)
		{
			string strSelectTable = " select top " + intPageNum + " ";
			string strWhere = " WHERE ";
			string strNotIn = " not in (select top " + (intPageIndex-1)*intPageNum +" ";
			string strOrderBy = "";
			// The order clause is taken off this call's copy; WhereParam keeps it for the next call.
			string strCondition = this.strCondition;
			// The IndexOf match is case-sensitive, so only a lowercase "order by" is split off.
			// Any other casing stays inside the condition text.
			int intOrderByPos =  strCondition.IndexOf("order by");
			if (intOrderByPos !=- 1)
			{
				 strOrderBy = strCondition.Substring(intOrderByPos);
				 strCondition = strCondition.Substring(0,intOrderByPos);
			}
			strSqlCount = "select count(*) from ";
  
			if (selectCommand == null)
			{
				selectCommand = new OleDbCommand(strSelectTable, dbConnection);
			}

			OleDbParameterCollection cmdParmsCol = selectCommand.Parameters;
			selectCommand.Parameters.Clear();

			bool blnNoSet = true;
			foreach( BaseDataColumn myColumn in myTable.Columns )
			{
				if (myColumn.IsValidColumn) 
				{
					if (blnNoSet)
					{
						strSelectTable = strSelectTable + myColumn.ColumnName;
						blnNoSet = false;
					}
					else
					{
						strSelectTable = strSelectTable + ", " + myColumn.ColumnName;
					}
					if (myColumn.IsKeyColumn)
					{
						if (strCondition.Trim().Length>0)
						{
							if (intPageIndex ==1)
								strWhere = strWhere  +  strCondition + strOrderBy;
							else
							{
								strWhere = strWhere + "(" + myColumn.ColumnName + strNotIn + myColumn.ColumnName + " from " + myTable.TableName + " where ("+strCondition+") "+strOrderBy+")) and ("+strCondition+")"+strOrderBy;

							}
						}
						else
						{
							if (intPageIndex ==1)
								strWhere = " " +  strOrderBy;
							else
							{
								strWhere = " "+ strWhere + "("+myColumn.ColumnName +strNotIn+myColumn.ColumnName+" from "+myTable.TableName+" "+strOrderBy+")"+strOrderBy;
							}
						}
					}
				}
			}
			strSelectTable = strSelectTable + " from " + myTable.TableName;
			selectCommand.CommandType = CommandType.Text ;
			selectCommand.CommandText =  strSelectTable + strWhere;
			if (strCondition.Trim().Length > 0)
			{
				// The count query uses the condition without its order clause and without TOP, so
				// it counts every matching row.
				strSqlCount = strSqlCount + myTable.TableName + " where " + strCondition ;
			}
			else
			{
				strSqlCount = strSqlCount + myTable.TableName;
			}
			return selectCommand;
		}

		/// <summary>
		/// Fills each table with one page. intRecordCount ends up holding the count for the last
		/// table looped over.
		/// </summary>
		public override bool GetPageDataSet(DataSet myDataSet,int intPageNum,int intPageIndex,out int intRecordCount)
		{
			
			string strSqlCount ="";
			intRecordCount = 0;
			if(dsAdapter == null)
			{
				throw new System.ObjectDisposedException(this.GetType().FullName);
			}
			
			try
			{
				foreach(DataTable myTable in myDataSet.Tables)
				{
					dsAdapter.SelectCommand= GetPageSelectCommand(intPageNum,intPageIndex,myTable,out strSqlCount);
					dsAdapter.Fill(myDataSet,myTable.TableName);
					// GetOneValue returns an empty string when the count fails, and
					// Convert.ToInt32 of that throws. The catch below then turns this into false.
					intRecordCount = Convert.ToInt32(GetOneValue(strSqlCount));
				}
				return true;
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return false;
			}
		}
		/// <summary>
		/// Fill adds the selected rows to each table of the given DataSet, using the columns each
		/// table already defines.
		/// </summary>
		public override bool GetDataSet(DataSet myDateSet)
		{
            if(dsAdapter == null)
			{
				throw new System.ObjectDisposedException(this.GetType().FullName);
			}
			
			try
			{
				
				foreach( DataTable myTable in myDateSet.Tables )
				{
					dsAdapter.SelectCommand= GetSelectAllCommand(myTable);
					dsAdapter.Fill(myDateSet,myTable.TableName);
				}	
				
				return true;
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return false;
			}			
		}
		
		/// <summary>
		/// Selects the valid columns, adding the condition in parentheses and the order clause
		/// after it. The condition "Age&gt;1 order by Name" with columns Id, Name gives " SELECT Id
		/// , Name FROM T WHERE (Age&gt;1 ) order by Name". A condition that is only an order clause
		/// takes the else branch.
		/// </summary>
		private OleDbCommand GetSelectAllCommand(DataTable myTable)
		{
			string strSelectTable = " SELECT ";
			string strWhere = "";
			string strOrderBy = "";
			// The order clause is taken off this call's copy; WhereParam keeps it for the next call.
			string strCondition = this.strCondition;
			int intOrderByPos =  strCondition.IndexOf("order by");
			if (intOrderByPos !=- 1)
			{
				strOrderBy = strCondition.Substring(intOrderByPos);
				strCondition = strCondition.Substring(0,intOrderByPos);
			}
			strWhere = " WHERE (" + strCondition + ") ";  

			if (selectCommand == null)
			{
				selectCommand = new OleDbCommand(strSelectTable, dbConnection);
			}

			bool blnNoSet = true;
			foreach( BaseDataColumn myColumn in myTable.Columns )
			{
				if (myColumn.IsValidColumn) 
				{
					if (blnNoSet)
					{
						strSelectTable = strSelectTable + myColumn.ColumnName + " ";
						blnNoSet = false;
					}
					else
					{
						strSelectTable = strSelectTable + ", " + myColumn.ColumnName;
					}
				}
				
			}
			selectCommand.CommandType = CommandType.Text ;
			if (strCondition.Trim().Length>0)
			{
				selectCommand.CommandText =  strSelectTable + " FROM " + myTable.TableName + strWhere + strOrderBy;
			}
			else
			{
				selectCommand.CommandText =  strSelectTable + " FROM " + myTable.TableName + " " + strOrderBy;
			}
			return selectCommand;
		}
		/// <summary>
		/// Replaces the shared dsAdapter with a new one built from strSql, which later operations
		/// then use. Exceptions are not caught here. The view is the default view of the first
		/// result table.
		/// </summary>
		public override DataView GetDataView(string strSql)
		{
			DataView myDataView = new DataView();
		
            if (dbConnection.State == ConnectionState.Closed )
			{
				dbConnection.Open();
			}
			try
			{
				dsAdapter = new OleDbDataAdapter(strSql, dbConnection );			
				DataSet myDataSet = new DataSet();
				dsAdapter.Fill(myDataSet);
				myDataView = myDataSet.Tables[0].DefaultView;
			}
			finally
			{
				dbConnection.Close();
			}
			return myDataView;
		}
		/// <summary>
		/// Returns the first column of the first row as text. On any exception, including a null
		/// result when no row comes back, it logs the error and returns an empty string. A DBNull
		/// value also becomes an empty string.
		/// </summary>
		public override string GetOneValue(string strSql)
		{
			string strReturn = "";
			if (dbConnection.State == ConnectionState.Closed )
			{
				dbConnection.Open();
			}
			try
			{
				OleDbCommand myOleDbCommand = new OleDbCommand(strSql, dbConnection);			
                strReturn = myOleDbCommand.ExecuteScalar().ToString();
			}
			catch(Exception e)
			{
				
				WriteLog.WriteErrLog(e.ToString());
				dbConnection.Close();

			}
			finally
			{
				dbConnection.Close();
			}
			return strReturn;
		}
		public override bool ExecuteSqlNoneReturn(string strSql)
		{
			
			OleDbCommand wzCommand =new OleDbCommand(strSql,this.dbConnection);
			if (dbConnection.State==ConnectionState.Closed) 
			{
				dbConnection.Open () ;
			}
			try
			{
				// ExecuteNonQuery returns -1 when no row count applies, and that is reported as
				// false. A statement that affects 0 rows still counts as true.
				if (wzCommand.ExecuteNonQuery()>-1)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			catch(Exception e)
			{
				WriteLog.WriteErrLog(e.ToString());
				return false ;
			}
			finally
			{
				this.dbConnection.Close();
			}
			
		}
		
	}
}
