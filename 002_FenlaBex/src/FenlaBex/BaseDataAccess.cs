/*
 * Declares the data operations that concrete database access types must implement: saving,
 * inserting, deleting and loading DataSets, paged loads, and running raw SQL for a view, a single
 * value or no result. Callers can hold any implementation through this type.
 */
using System.Data;

namespace FenlaBex
{
	public abstract class BaseDataAccess
	{
		private string _WhereParam;
		public virtual string WhereParam
		{
			get
			{
				return _WhereParam;
			}
			set
			{
				this._WhereParam = value;
			}
		}
		protected BaseDataAccess()
		{
		}
		public abstract bool UpdateObjectData(DataSet myDataSet);
		public abstract bool InsertObjectData(DataSet myDataSet);
		public abstract int InsertRelationDataSet(DataSet myDataSet);
		public abstract bool DeleteObjectData(DataSet myDataSet);
		/// <summary>
		/// Reports the total row count through the out parameter, separate from the page that is
		/// filled.
		/// </summary>
		public abstract bool GetPageDataSet(DataSet myDataSet,int intPageNum,int intPageIndex, out int intRecordCount);
		public abstract bool GetDataSet(DataSet myDateSet);
		public abstract DataView GetDataView(string strSql);
		public abstract string GetOneValue(string strSql);
		public abstract bool ExecuteSqlNoneReturn(string strSql);
	}
}
