namespace FenlaBex
{
	/// <summary>
	/// Summary description for WriteLog.
	/// </summary>
	public class WriteLog
	{
		public WriteLog()
		{			
		}
		public void WriteErrLog(string strLog)
		{ 
		}
	}
}
