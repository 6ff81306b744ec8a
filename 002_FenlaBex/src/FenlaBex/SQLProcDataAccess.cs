/*
 * Implements BaseDataAccess for SQL Server by generating INSERT, UPDATE, DELETE and SELECT text
 * from the columns of each DataTable in a DataSet, where every column is a BaseDataColumn that
 * carries key, validity and SqlDbType information. Each write method opens the one shared
 * connection and starts a transaction. It then points the shared SqlDataAdapter at a command
 * rebuilt for each table, calls Update, and commits or rolls back before closing. WhereParam holds
 * a raw SQL condition, optionally ending in "order by", that is spliced into the generated text.
 * The public data methods log caught exceptions through WriteLog and report failure as false, -1
 * or an empty string.
 */
using System;
using System.Data ; 
using System.Data.SqlClient ;
using System.Data.Common;

namespace FenlaBex
{
	/// <summary>
	/// Summary description for SQLProcDataAccess.
	/// </summary>
	public class SQLProcDataAccess : BaseDataAccess
	{
		/// <summary>
		/// Shared adapter used by the write and fill methods. Dispose sets it to null, and several
		/// methods test for that null to throw ObjectDisposedException.
		/// </summary>
		private SqlDataAdapter dsAdapter ;
		/// <summary>
		/// Transaction of the write in progress; OnRowUpdated reads it so that its identity query
		/// joins the same transaction.
		/// </summary>
		private SqlTransaction dsTransaction;

		private SqlConnection dbConnection ;
		/// <summary>
		/// These command objects are created once on dbConnection and then reused; each builder
		/// clears their parameters and rewrites their text on every call.
		/// </summary>
		private SqlCommand selectCommand ;
		private SqlCommand updateCommand ;
		private SqlCommand InsertCommand ;
		private SqlCommand deleteCommand ;
		/// <summary>
		/// Raw SQL condition spliced into WHERE clauses exactly as written, optionally ending in an
		/// "order by" clause; the empty default means no condition.
		/// </summary>
		private string strCondition = "";
		public override string  WhereParam
		{
			get{return strCondition;}
			set{strCondition   =   value;}
		}
		/// <summary>
		/// Identity value captured by OnRowUpdated and returned by InsertRelationDataSet.
		/// </summary>
		private int intAutoID = 0 ;
		private DBConfigration myDBConfigration = new DBConfigration();
		private WriteLog WriteLog = new WriteLog();
		private CommonFuction CommonFuction = new CommonFuction();

		public SQLProcDataAccess()
		{
			dsAdapter = new SqlDataAdapter();
			// The connection is only created here; each method opens and closes it around its own
			// work.
			dbConnection = new SqlConnection(myDBConfigration.GetConnString()) ;
		}

		public SQLProcDataAccess(string connectionString)
		{
			dsAdapter = new SqlDataAdapter();
			dbConnection = new SqlConnection(connectionString) ;
		}

		// Do not make this method virtual.
		// A derived class should not be able to override this method.
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(true);
		}


		// Dispose(bool disposing) executes in two distinct scenarios. 
		// If disposing equals true, the method has been called directly 
		// or indirectly by a user's code. Managed and unmanaged resources
		// can be disposed. 
		// If disposing equals false, the method has been called by the 
		// runtime from inside the finalizer and you should not reference 
		// other objects. Only unmanaged resources can be disposed.
		protected virtual void Dispose(bool disposing) 
		{
			if(!disposing)
			{
				return;
			}
			if(dsAdapter != null)
			{
				// SelectCommand stays null until a fill has assigned one, in which case no
				// connection is disposed here.
				if(dsAdapter.SelectCommand != null)
				{
					if(dsAdapter.SelectCommand.Connection != null)
					{
						// For commands built in this class, this connection is dbConnection.
						dsAdapter.SelectCommand.Connection.Dispose() ;
					}
					dsAdapter.SelectCommand.Dispose() ;
				}
				dsAdapter.Dispose() ;
				// The null adapter is the disposed marker that the data methods check before use.
				dsAdapter = null ;
			}
		}


		private SqlCommand GetUpdateByIdCommand(DataTable myTable)
		{
			string strSql = " UPDATE " ;
			string strWhere= "";
			// With a condition, the column named by GetKeyField is removed from the DataTable
			// itself. That column then takes no part in SET, WHERE or the parameters, and the
			// caller's table loses it.
			if(strCondition.Trim().Length > 0)
			{
				strWhere = " WHERE (" + strCondition+") ";
                
				string strKeyField= "";
				strKeyField = CommonFuction.GetKeyField(myTable);
				myTable.Columns.Remove(strKeyField);
			}
			else
			{
				strWhere = " WHERE " ;
			}
		   
			strSql += myTable.TableName +" SET ";

			if(updateCommand == null)
			{
				updateCommand = new SqlCommand(strSql,dbConnection) ;
			}
			// The alias and updateCommand.Parameters are the same collection, so the Clear below
			// empties both.
			SqlParameterCollection myParameterCollection = updateCommand.Parameters ;

			updateCommand.Parameters.Clear();

			bool bolIsNeedComma = true;
			bool bolIsNeedAnd = true;
			foreach(BaseDataColumn dc in myTable.Columns )
			{
				// Columns for which GetColumnIsNull returns true are left out of both SET and
				// WHERE.
				if(!CommonFuction.GetColumnIsNull(myTable,dc))
				{
					if(dc.IsKeyColumn)
					{
						if(bolIsNeedAnd)
						{
							 strWhere = strWhere +dc.ColumnName +" = @"+dc.ColumnName;
							 bolIsNeedAnd = false;
						}
						else
						{
             
							strWhere = strWhere +" AND "+ dc.ColumnName +" = @"+dc.ColumnName;
						}
					}
					else
					{
						if(bolIsNeedComma)
						{
							strSql = strSql + dc.ColumnName+" = @"+dc.ColumnName;
							bolIsNeedComma = false;
						}
						else
						{
							strSql = strSql + ", "+ dc.ColumnName +" = @"+dc.ColumnName;
						}
						
						// SourceColumn makes the adapter copy each row's value in that column into
						// the parameter at Update time.
						myParameterCollection.Add(new SqlParameter("@"+dc.ColumnName,dc.ColumnSqlDbType )) ;
						myParameterCollection["@"+dc.ColumnName].SourceColumn = dc.ColumnName;
					}
				}
			}
                 

			// Key parameters are added in a second pass so that they follow all SET parameters;
			// this pass does not check GetColumnIsNull.
			foreach(BaseDataColumn dc in myTable.Columns )
			{
				if(dc.IsKeyColumn)
				{
					myParameterCollection.Add(new SqlParameter("@"+dc.ColumnName, dc.ColumnSqlDbType)) ;
					myParameterCollection["@"+dc.ColumnName].SourceColumn = dc.ColumnName;
				}
			}
                 
			updateCommand.CommandType = CommandType.Text;
			updateCommand.CommandText = strSql + strWhere;

			return updateCommand;
		}

		/// <summary>
		/// Updates every table of the DataSet inside one transaction, so a failure in any table
		/// rolls back all of them and returns false.
		/// </summary>
		public override bool UpdateObjectData(DataSet myDataSet)
		{
			if(dsAdapter == null)
			{
				throw new ObjectDisposedException(this.GetType().FullName);  
			}
			try
			{
				dbConnection.Open();
				try
				{
					// If the transaction cannot start, the connection is closed and false is
					// returned before any data is sent.
					dsTransaction = dbConnection.BeginTransaction();
				}
				catch(Exception ex)
				{
					///写错误日志
					WriteLog.WriteErrLog(ex.ToString());
					dbConnection.Close();
					return false;
				}

				try
				{
					foreach(DataTable dt in myDataSet.Tables)
					{
						// The command is rebuilt per table because each table has its own column
						// list. Update sends rows according to RowState: modified rows use this
						// command, and added or deleted rows use the adapter's insert or delete
						// command.
						dsAdapter.UpdateCommand = GetUpdateByIdCommand(dt);
						// A command on a connection with a pending local transaction must carry
						// that transaction, or SqlClient refuses to execute it.
						dsAdapter.UpdateCommand.Transaction = dsTransaction;
						dsAdapter.Update(myDataSet,dt.TableName);
					}
					dsTransaction.Commit();
				}
				catch(Exception ex)
				{
					////写错误日志
					WriteLog.WriteErrLog(ex.ToString());
					dsTransaction.Rollback();
					return false;
				}
				finally
				{
					dbConnection.Close();
				}
				// Runs only after a commit and marks every row unchanged, so the same changes are
				// not sent again.
				myDataSet.AcceptChanges();

				return true;
			}
			catch(Exception ex)
			{
				///写错误日志
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
		}

		private SqlCommand GetInsertCommand(DataTable myTable)
		{
			string strSql = " INSERT INTO " ;
			string strWhere = " VALUES ( " ;
			strSql += myTable.TableName;

			if(InsertCommand == null)
			{
				InsertCommand = new SqlCommand(strSql,dbConnection) ;
			}
			SqlParameterCollection myParameterCollection = InsertCommand.Parameters ;

			InsertCommand.Parameters.Clear();

			bool bolIsNeedComma = true;
			string strId;
			strId = CommonFuction.GetKeyField(myTable);
			foreach(BaseDataColumn dc in myTable.Columns )
			{
				// Skips null columns, the column named by GetKeyField and auto-increment columns,
				// so none of their values are sent.
				if((!CommonFuction.GetColumnIsNull(myTable,dc)) && (dc.ColumnName != strId) && (!dc.AutoIncrement))
				{
					if(bolIsNeedComma)
					{
						strSql = strSql +" (" + dc.ColumnName;
						strWhere = strWhere + "@" + dc.ColumnName;
						bolIsNeedComma = false;
					}
					else
					{
						strSql = strSql +", "+dc.ColumnName;
						strWhere = strWhere + ",@" + dc.ColumnName;
					}
					myParameterCollection.Add(new SqlParameter("@"+dc.ColumnName,dc.ColumnSqlDbType));
					myParameterCollection["@"+dc.ColumnName].SourceColumn = dc.ColumnName;
				}
			}
                 
			InsertCommand.CommandType = CommandType.Text;
			// For table Orders with qualifying columns Name and Qty, the text is " INSERT INTO
			// Orders (Name, Qty)  VALUES ( @Name,@Qty )". At least one column must qualify for the
			// column list to open.
			InsertCommand.CommandText = strSql +") "+ strWhere + " )";
               
			return InsertCommand;
		}
		public override bool InsertObjectData(DataSet myDataSet)
		{
			// Only the two insert methods take this lock. Concurrent inserts on one instance
			// therefore run one at a time, while updates, deletes and reads do not wait on it.
			lock(this)
			{
				if(dsAdapter == null)
				{
					throw new ObjectDisposedException(this.GetType().FullName);  
				}
				try
				{
					dbConnection.Open();
					try
					{
						dsTransaction = dbConnection.BeginTransaction();
					}
					catch(Exception ex)
					{
						///写错误日志
						WriteLog.WriteErrLog(ex.ToString());
						dbConnection.Close();
						return false;
					}
                    
					try
					{
						// AutoCreatID runs inside the open transaction before any insert, and a
						// false result rolls back and returns false.
						if(AutoCreatID(myDataSet,dsTransaction))
						{
							foreach(DataTable dt in myDataSet.Tables)
							{
								dsAdapter.InsertCommand = GetInsertCommand(dt);
								dsAdapter.InsertCommand.Transaction = dsTransaction;
								dsAdapter.Update(myDataSet,dt.TableName);
							}
							dsTransaction.Commit();
						}
						else
						{
							dsTransaction.Rollback();
							return false ;
						}
					}
					catch(Exception ex)
					{
						///写错误日志
						WriteLog.WriteErrLog(ex.ToString());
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
				catch(System.Exception ex)
				{
					///写错误日志
					WriteLog.WriteErrLog(ex.ToString());
					return false;
				}
			}
		}

		/// <summary>
		/// Override point called with the open transaction before the inserts; this base version
		/// always returns true, so the inserts proceed.
		/// </summary>
		protected virtual  bool AutoCreatID(DataSet dataSet, SqlTransaction myTransaction)
		{
			return true;
		}

		/// <summary>
		/// Inserts the parent table of the first DataRelation and captures the identity of the
		/// parent rows it sends. It writes that identity into each child row's foreign key, then
		/// inserts the child table. All of this happens in one transaction, and the method returns
		/// the identity, or -1 on failure.
		/// </summary>
		public override int InsertRelationDataSet(DataSet myDataSet)
		{
			lock(this)
			{
				if(dsAdapter == null)
				{
					throw new ObjectDisposedException(this.GetType().FullName);  
				}
				try
				{
					dbConnection.Open();
					try
					{
						dsTransaction = dbConnection.BeginTransaction();

					}
					catch(Exception ex)
					{
						///写错误日志
						WriteLog.WriteErrLog(ex.ToString());
						dbConnection.Close();
						return -1;
					}

					try
					{
						DataTable myParentTable; 
						// Only the first relation is used. A DataSet with no relations throws
						// here, and the catch turns that into a rollback and -1.
						myParentTable   =    myDataSet.Relations[0].ParentTable;

						dsAdapter.InsertCommand = GetInsertCommand(myParentTable);
						dsAdapter.InsertCommand.Transaction = dsTransaction;
						// The handler runs after each parent row is sent and stores that row's
						// identity in intAutoID, so with several new parent rows the last one
						// wins.
						dsAdapter.RowUpdated += new SqlRowUpdatedEventHandler ( OnRowUpdated );
						dsAdapter.Update(myDataSet,myParentTable.TableName); //Relations对象父表
						// Unhooked before the child insert so that child rows do not overwrite
						// intAutoID.
						dsAdapter.RowUpdated -= new SqlRowUpdatedEventHandler ( OnRowUpdated );

						DataTable myChildTable;
						myChildTable    =   myDataSet.Relations[0].ChildTable;

						// Must run after the parent Update, because it copies intAutoID into the
						// child rows before they are sent.
						dsAdapter.InsertCommand   =   GetInsertRelationCommand(myDataSet.Relations[0]);
						dsAdapter.InsertCommand.Transaction   =   dsTransaction;

						dsAdapter.Update(myDataSet,myChildTable.TableName); //Relations对象子表

						dsTransaction.Commit();
					}
					catch(Exception ex)
					{
						///写错误日志
						WriteLog.WriteErrLog(ex.ToString());
						dsTransaction.Rollback();
						return -1;
					}
					finally
					{
						// Unhooking again covers an exception thrown during the parent Update; -=
						// with no matching handler does nothing.
						dsAdapter.RowUpdated -= new SqlRowUpdatedEventHandler ( OnRowUpdated );
						dbConnection.Close();
					}
					myDataSet.AcceptChanges();

					// For example, a parent identity of 57 returns 57, and every child row was
					// sent with 57 in its foreign key column.
					return intAutoID;
				}
				catch(System.Exception ex)
				{
					///写错误日志
					WriteLog.WriteErrLog(ex.ToString());
					return -1;
				}
			}
		}

		protected void OnRowUpdated(object sender, SqlRowUpdatedEventArgs e) 
		{
			// The identity query must use the same connection and the open transaction to run
			// inside it; @@IDENTITY gives the last identity generated on this connection.
			SqlCommand command = new SqlCommand("select @@IDENTITY", dbConnection);
			command.Transaction  =  dsTransaction;
			// Only insert statements read the identity; other statement types leave intAutoID
			// unchanged.
			if (e.StatementType == StatementType.Insert)
			{
				intAutoID = Convert.ToInt32(command.ExecuteScalar ());
			}
		}
		/// <summary>
		/// Stamps intAutoID into the parent's first row and into every child row, then builds the
		/// child INSERT the same way as GetInsertCommand, except that the key column is not
		/// skipped.
		/// </summary>
		private SqlCommand GetInsertRelationCommand(DataRelation myRelation)
		{
			DataTable myParentTable;
			myParentTable   =   myRelation.ParentTable;
			// Only the first column of each key is used, so a multi-column key gets just its first
			// column filled.
			string strParentTableKeyField = myRelation.ParentKeyConstraint.Columns[0].ColumnName;

			DataTable myChildTable;
			myChildTable    =   myRelation.ChildTable;
			string strChildTableKeyField = myRelation.ChildKeyConstraint.Columns[0].ColumnName;

			myParentTable.Rows[0][strParentTableKeyField] = intAutoID ;
			// AcceptChanges keeps the key stamped into the parent row from counting as a pending
			// change.
			myParentTable.AcceptChanges() ;

			for(int i=0;i<myChildTable.Rows.Count;i++)
			{
				// Every child row gets the same value, whichever parent row it relates to.
				myChildTable.Rows[i][strChildTableKeyField] = intAutoID;
			}
              
			string strSql   =   " INSERT INTO " ;
			string strWhere = " VALUES ( " ;
			strSql   +=   myChildTable.TableName;

			// Reuses the InsertCommand object shared with GetInsertCommand; its parameters are
			// cleared and rebuilt for the child table.
			if(InsertCommand == null)
			{
				InsertCommand  =  new SqlCommand(strSql,dbConnection) ;
			}
			SqlParameterCollection myParameterCollection = InsertCommand.Parameters ;
			InsertCommand.Parameters.Clear();
			
			bool bolIsNeedComma = true;
			foreach(BaseDataColumn dc in myChildTable.Columns )
			{
				if((!CommonFuction.GetColumnIsNull(myChildTable,dc)) && (!dc.AutoIncrement))
				{
					if(bolIsNeedComma)
					{
						strSql = strSql +" (" + dc.ColumnName;
						strWhere = strWhere +"@"+ dc.ColumnName;
						bolIsNeedComma = false;
					}
					else
					{
						strSql = strSql +", "+dc.ColumnName;
						strWhere = strWhere + ",@" + dc.ColumnName;
					}
					myParameterCollection.Add(new SqlParameter("@"+dc.ColumnName,dc.ColumnSqlDbType));
					myParameterCollection["@"+dc.ColumnName].SourceColumn = dc.ColumnName;
				}
			}
                 
			InsertCommand.CommandType = CommandType.Text;
			InsertCommand.CommandText = strSql +") "+ strWhere + " )";
               
			return InsertCommand;
		}
		private SqlCommand GetDeleteByIdCommand(DataTable myTable)
		{
			string strSql = " DELETE FROM " ;
			strSql += myTable.TableName;
			string strWhere = "";

			if(strCondition.Trim().Length > 0)
			{
				//删除满足条件的子集时使用
				string strKeyField= "";
				strKeyField = CommonFuction.GetKeyField(myTable);
				// As in the update builder, this path removes the column named by GetKeyField from
				// the caller's DataTable.
				myTable.Columns.Remove(strKeyField);
				strWhere = " WHERE (" + strCondition+") ";
			}
			else
			{
				//删除全表时使用
				strWhere = " WHERE " ;
			}
		   

			if(deleteCommand == null)
			{
				deleteCommand = new SqlCommand(strSql,dbConnection) ;
			}
			SqlParameterCollection myParameterCollection = deleteCommand.Parameters ;
			deleteCommand.Parameters.Clear();
			bool bolIsNeedAnd = true;
			foreach(BaseDataColumn dc in myTable.Columns )
			{
				// Key columns are added here without a GetColumnIsNull check.
				if(dc.IsKeyColumn)
				{
					if(bolIsNeedAnd)
					{
						strWhere = strWhere +dc.ColumnName +" = @"+dc.ColumnName;
						bolIsNeedAnd = false;
					}
					else
					{
						strWhere = strWhere +" And "+dc.ColumnName +" = @"+dc.ColumnName;
					}
					myParameterCollection.Add(new SqlParameter("@"+dc.ColumnName, dc.ColumnSqlDbType)) ;
					myParameterCollection["@"+dc.ColumnName].SourceColumn = dc.ColumnName;
				}
			}
                 
			deleteCommand.CommandType = CommandType.Text;
			deleteCommand.CommandText = strSql+strWhere;


			return deleteCommand;
		}

		/// <summary>
		/// Follows the same single-transaction pattern as UpdateObjectData, but Update sends
		/// deleted rows through the rebuilt delete command.
		/// </summary>
		public override bool DeleteObjectData(DataSet myDataSet)
		{

			if(dsAdapter == null)
			{
				throw new ObjectDisposedException(this.GetType().FullName);  
			}
			try
			{
				dbConnection.Open();
				try
				{
					dsTransaction = dbConnection.BeginTransaction();

				}
				catch(Exception ex)
				{
					///写错误日志
					WriteLog.WriteErrLog(ex.ToString());
					dbConnection.Close();
					return false;
				}
				try
				{
					foreach(DataTable dt in myDataSet.Tables)
					{
						dsAdapter.DeleteCommand = GetDeleteByIdCommand(dt);
						dsAdapter.DeleteCommand.Transaction = dsTransaction;
						dsAdapter.Update(myDataSet,dt.TableName);
					}
					dsTransaction.Commit();
				}
				catch(Exception ex)
				{
					////写错误日志
					WriteLog.WriteErrLog(ex.ToString());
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
			catch(Exception ex)
			{
				///写错误日志
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
		}


		//根据指定存储过程取得存储过程指定页的数据集对象


		public SqlCommand GetPagingRecord(bool ordertype, int pageindex, int pagesize, string keyfield, string strwhere, string tablename, string fieldlist, string orderfield)
		{
			// Only builds the call to the GetPagingRecord stored procedure on dbConnection; it
			// runs later, for example in Fill, so the parameter names must match that procedure.
			SqlCommand myCommand;

			myCommand=new SqlCommand("GetPagingRecord",dbConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			
			// A true ordertype is sent as bit 1; GetPageSelectCommand sets it when the order
			// clause has a trailing " desc".
			SqlParameter parameterordertype=new SqlParameter("@ordertype",SqlDbType.Bit,1);
			parameterordertype.Value=ordertype;
			myCommand.Parameters.Add(parameterordertype);
			
			SqlParameter parameterpageindex=new SqlParameter("@pageindex",SqlDbType.Int,4);
			parameterpageindex.Value=pageindex;
			myCommand.Parameters.Add(parameterpageindex);

			SqlParameter parameterpagesize=new SqlParameter("@pagesize",SqlDbType.Int,4);
			parameterpagesize.Value=pagesize;
			myCommand.Parameters.Add(parameterpagesize);

			SqlParameter parameterkeyfield=new SqlParameter("@keyfield",SqlDbType.VarChar,100);
			parameterkeyfield.Value=keyfield;
			myCommand.Parameters.Add(parameterkeyfield);

			
			// The declared sizes limit what is sent: 4000 characters for the condition and field
			// list, 100 for names.
			SqlParameter parameterstrwhere=new SqlParameter("@strwhere",SqlDbType.VarChar,4000);
			parameterstrwhere.Value=strwhere;
			myCommand.Parameters.Add(parameterstrwhere);

			SqlParameter parametertablename=new SqlParameter("@tablename",SqlDbType.VarChar,100);
			parametertablename.Value=tablename;
			myCommand.Parameters.Add(parametertablename);

			SqlParameter parameterfieldlist=new SqlParameter("@fieldlist",SqlDbType.VarChar,4000);
			parameterfieldlist.Value=fieldlist;
			myCommand.Parameters.Add(parameterfieldlist);

			SqlParameter parameterorderfield=new SqlParameter("@orderfield",SqlDbType.VarChar,100);
			parameterorderfield.Value=orderfield;
			myCommand.Parameters.Add(parameterorderfield);
			return myCommand;
		}



		public SqlCommand GetPagingData(bool ordertype, int pageindex, int pagesize, string keyfield, string strwhere, string tablename, string fieldlist, string orderfield)
		{
			// Sends the same eight parameters, with the same types and sizes, as GetPagingRecord,
			// but calls the GetPagingData procedure.
			SqlCommand myCommand;
			myCommand=new SqlCommand("GetPagingData",dbConnection);
			myCommand.CommandType = CommandType.StoredProcedure;
			
			SqlParameter parameterordertype=new SqlParameter("@ordertype",SqlDbType.Bit,1);
			parameterordertype.Value=ordertype;
			myCommand.Parameters.Add(parameterordertype);
			
			SqlParameter parameterpageindex=new SqlParameter("@pageindex",SqlDbType.Int,4);
			parameterpageindex.Value=pageindex;
			myCommand.Parameters.Add(parameterpageindex);

			SqlParameter parameterpagesize=new SqlParameter("@pagesize",SqlDbType.Int,4);
			parameterpagesize.Value=pagesize;
			myCommand.Parameters.Add(parameterpagesize);

			SqlParameter parameterkeyfield=new SqlParameter("@keyfield",SqlDbType.VarChar,100);
			parameterkeyfield.Value=keyfield;
			myCommand.Parameters.Add(parameterkeyfield);

			
			SqlParameter parameterstrwhere=new SqlParameter("@strwhere",SqlDbType.VarChar,4000);
			parameterstrwhere.Value=strwhere;
			myCommand.Parameters.Add(parameterstrwhere);

			SqlParameter parametertablename=new SqlParameter("@tablename",SqlDbType.VarChar,100);
			parametertablename.Value=tablename;
			myCommand.Parameters.Add(parametertablename);

			SqlParameter parameterfieldlist=new SqlParameter("@fieldlist",SqlDbType.VarChar,4000);
			parameterfieldlist.Value=fieldlist;
			myCommand.Parameters.Add(parameterfieldlist);

			SqlParameter parameterorderfield=new SqlParameter("@orderfield",SqlDbType.VarChar,100);
			parameterorderfield.Value=orderfield;
			myCommand.Parameters.Add(parameterorderfield);
			return myCommand;
		}

		public SqlCommand GetPageSelectCommand(int intPageNum,int intPageIndex,DataTable myTable,out string strSqlCount)
		{
			string strKeyField = "";
			string strFieldList = "";
			string strOrderField = "";
			bool bolOrderType = false;
			// The order clause is taken off this call's copy; WhereParam keeps it for the next call.
			string strCondition = this.strCondition;

			// The match is case-sensitive, so only a lowercase "order by" is split off. For
			// example, "Qty>0 order by Name desc" gives the condition "Qty>0 ", the order field
			// "Name" and a descending order.
			int intc = strCondition.IndexOf("order by");

			if(intc != -1)
			{
				// Adding 9 skips "order by" and the single space after it.
				strOrderField = strCondition.Substring(intc+9);
				strCondition = strCondition.Substring(0,intc);
				intc = strOrderField.IndexOf(" desc");
				if(intc != -1)
				{
					strOrderField = strOrderField.Substring(0,intc);
					bolOrderType = true;
				}
				// This check runs after the desc check, so when both appear, " asc" decides the
				// order.
				intc = strOrderField.IndexOf(" asc");
				if(intc != -1)
				{
					strOrderField = strOrderField.Substring(0,intc);
					bolOrderType = false;
				}
			}

			strSqlCount = "select count(*) from ";  
			bool bolIsNeedComma = true;
      
			// Valid columns form the field list. The first valid key column becomes the default
			// sort field, while strKeyField ends up as the last valid key column.
			foreach(BaseDataColumn dc in myTable.Columns )
			{
				if(dc.IsValidColumn)
				{
					if(bolIsNeedComma)
					{
						strFieldList += dc.ColumnName ;
						bolIsNeedComma = false;
					}
					else
					{
						strFieldList = strFieldList + ", "+dc.ColumnName ;
					}
            
					if(dc.IsKeyColumn)
					{
						strKeyField = dc.ColumnName;
						if(strOrderField == "")
						{
							strOrderField = dc.ColumnName;
						}
					}
				}
			}

			// intPageNum is sent as the page size and intPageIndex minus one as the page index;
			// for example, an intPageIndex of 3 sends 2.
			selectCommand = GetPagingRecord(bolOrderType,intPageIndex-1,intPageNum,strKeyField,strCondition,myTable.TableName,strFieldList,strOrderField) ;
			// The count query uses the condition without its order clause, so it counts the rows
			// the page is drawn from.
			if(strCondition.Trim().Length > 0)
			{
				strSqlCount = strSqlCount+myTable.TableName+" where " + strCondition ;
			}
			else
			{
				strSqlCount = strSqlCount+myTable.TableName;
			}

			return selectCommand;
		}

		public override bool GetPageDataSet(DataSet myDataSet,int intPageNum,int intPageIndex,out int intRecordCount)
		{
			string strCountSql = "";
			intRecordCount = 0;

			if(dsAdapter == null)
			{
				throw new ObjectDisposedException(this.GetType().FullName);  
			}
			try
			{
				// Fill opens a closed connection and closes it again itself. intRecordCount ends
				// up holding the count for the last table.
				foreach(DataTable dt in myDataSet.Tables)
				{
					dsAdapter.SelectCommand = GetPageSelectCommand(intPageNum,intPageIndex,dt,out strCountSql);
					dsAdapter.Fill(myDataSet,dt.TableName);
					// GetOneValue returns an empty string on failure, which Convert.ToInt32
					// rejects with an exception, so a failed count makes this method return false.
					intRecordCount = Convert.ToInt32(GetOneValue(strCountSql));
				}
			}
			catch(Exception ex)
			{
				///写错误日志
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			return true;
		}

		public override bool GetDataSet(DataSet myDateSet)
		{
			if(dsAdapter == null)
			{
				throw new ObjectDisposedException(this.GetType().FullName);  
			}
			try
			{
				foreach(DataTable dt in myDateSet.Tables)
				{
					dsAdapter.SelectCommand = GetSelectAllCommand(dt);
					dsAdapter.Fill(myDateSet,dt.TableName);
				}
			}
			catch(Exception ex)
			{
				///写错误日志
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			return true;
		}


		private SqlCommand GetSelectAllCommand(DataTable myTable)
		{
			string strSql		=	" SELECT "; 
			string strWhere     = "";
			string strOrderBy = "";
			// The order clause is taken off this call's copy; WhereParam keeps it for the next call.
			string strCondition = this.strCondition;

			// Here the order clause is kept whole, from "order by" onward, and appended after the
			// WHERE part.
			int intc = strCondition.IndexOf("order by");

			if(intc != -1)
			{
				strOrderBy = strCondition.Substring(intc);
				strCondition = strCondition.Substring(0,intc);
			}

			strWhere = " WHERE (" + strCondition+") " ; 

			if(selectCommand == null)
			{
				selectCommand = new SqlCommand(strSql,dbConnection) ;
			}

			bool bolIsNeedComma = true;
			foreach(BaseDataColumn dc in myTable.Columns )
			{
				if(dc.IsValidColumn)
				{
					if(bolIsNeedComma)
					{
						strSql = strSql +dc.ColumnName + " " ;
						bolIsNeedComma = false;
					}
					else
					{
						strSql = strSql +", "+dc.ColumnName ;
					}
				}
			}


			selectCommand.CommandType = CommandType.Text;
			// With columns Id and Name and the condition "Qty>0 order by Name", the text is "
			// SELECT Id , Name FROM T WHERE (Qty>0 ) order by Name"; a condition of only "order by
			// Name" drops the WHERE.
			if(strCondition.Trim().Length > 0)
			{
				selectCommand.CommandText = strSql +" FROM " + myTable.TableName + strWhere + strOrderBy;
			}
			else
			{
				selectCommand.CommandText = strSql +" FROM " + myTable.TableName +" "+ strOrderBy;
			}
			return selectCommand ;

		}


		/// <summary>
		/// Replaces the shared dsAdapter with one bound to strSql, and later calls use that
		/// adapter. The view covers the first result table, so the query must return at least one.
		/// </summary>
		public override DataView GetDataView(string strSql)
		{
			DataView dv = new  DataView();
			if(dbConnection.State == ConnectionState.Closed) 
			{
				dbConnection.Open() ;
			}
			try
			{
				dsAdapter = new SqlDataAdapter(strSql,dbConnection);
				DataSet ds = new DataSet();
				dsAdapter.Fill(ds);
				dv = ds.Tables[0].DefaultView;
			}
			finally
			{
				// Runs whether or not Fill succeeds, leaving the connection closed.
				dbConnection.Close() ;
			}
			return  dv;
		}

		/// <summary>
		/// Returns the first column of the first row as text. A DBNull value gives "", and when
		/// there are no rows ExecuteScalar returns null, whose ToString throws. That error, like
		/// any other, is logged and "" is returned.
		/// </summary>
		public override string GetOneValue(string strSql)
		{
			string strGetValue = "";
			if(dbConnection.State == ConnectionState.Closed) 
			{
				dbConnection.Open() ;
			}
			try
			{
				try
				{
					SqlCommand mySqlCommand =new SqlCommand(strSql,dbConnection);
					strGetValue = mySqlCommand.ExecuteScalar().ToString() ;
				}
				catch(Exception ex)
				{
					///写错误日志
					WriteLog.WriteErrLog(ex.ToString());
					// Closing twice is harmless, because Close on a closed connection does
					// nothing.
					dbConnection.Close() ;
				}
			}
				
			finally
			{
				dbConnection.Close() ;
			}
			return strGetValue;
		}

		public override bool ExecuteSqlNoneReturn(string strSql)
		{
			SqlCommand mySqlCommand =new SqlCommand(strSql,dbConnection);
            
			if(dbConnection.State == ConnectionState.Closed) 
			{
				dbConnection.Open() ;
			}
			try
			{
				// ExecuteNonQuery returns the affected row count for INSERT, UPDATE and DELETE and
				// -1 for other statements, so only those counts, 0 included, give true.
				if(mySqlCommand.ExecuteNonQuery()>-1)
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			catch(Exception ex)
			{
				///写错误日志
				WriteLog.WriteErrLog(ex.ToString());
				return false;
			}
			finally
			{
				dbConnection.Close() ;
			}
		}
	}
}
