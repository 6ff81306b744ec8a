/*
 * Extends DataColumn with public fields for a SQL Server type and key and validity flags.
 */
using System;
using System.Data;

namespace FenlaBex
{
	public class BaseDataColumn : DataColumn
	{
		public SqlDbType ColumnSqlDbType;
		public Boolean IsKeyColumn;
		public Boolean IsValidColumn;
  
		public BaseDataColumn()
		{
		}
	}
}
