using System;
using System.Data.SqlClient;

namespace FenlaBex
{
	/// <summary>
	/// Plain field holder for one column; all Boolean flags start false.
	/// </summary>
	public class BaseDataColumn
	{
		public SqlCommand ColumnSqlDbType;
		public string ColumnName;
		public Boolean IsKeyColumn;
		public Boolean AutoIncrement;
		public Boolean IsValidColumn;
  
		public BaseDataColumn()
		{
		}
	}
}
