using System;
using System.Data;

namespace FenlaBex
{
	/// <summary>
	/// Holds no state, so one instance can serve any number of tables.
	/// </summary>
	public class CommonFuction
	{
		public CommonFuction(){}
  
		/// <summary>
		/// True when no row of the table holds a value in the column.
		/// </summary>
		public Boolean GetColumnIsNull(DataTable myTable, BaseDataColumn dc)
		{ 
			foreach(DataRow dr in myTable.Rows)
			{
				if(dr.RowState != DataRowState.Deleted && !dr.IsNull(dc))
				{
					return false;
				}
			}
			return true;
		}

		/// <summary>
		/// The name of the table's key column, or "" when it has none.
		/// </summary>
		public string GetKeyField(DataTable myTable)
		{
			foreach(BaseDataColumn dc in myTable.Columns)
			{
				if(dc.IsKeyColumn)
				{
					return dc.ColumnName;
				}
			}
			return "";
		}
	}
}
