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
  
		public Boolean GetColumnIsNull(DataTable myTable, BaseDataColumn dc)
		{ 
			return true;
		}

		public string GetKeyField(DataTable myTable)
		{
			return "";
		}
	}
}
