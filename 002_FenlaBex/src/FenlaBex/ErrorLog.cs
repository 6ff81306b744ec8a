/*
 * Forwards data-access errors to WriteLog.WriteErrLog as text, logging a SqlException through its
 * ToString output.
 */
using System.Data.SqlClient;
namespace FenlaBex
{
	/// <summary>
	/// 错误日志存储类。可用于记录程序启动日志，方面检查并排除故障
	/// </summary>
	public class ErrorLog
	{
		public ErrorLog()
		{}

		public void SaveDataAccessError(SqlException e)
		{
			SaveDataAccessError(e.ToString());
		}

		public void SaveDataAccessError(string message)
		{
			new WriteLog().WriteErrLog(message);
		}
	}
}
