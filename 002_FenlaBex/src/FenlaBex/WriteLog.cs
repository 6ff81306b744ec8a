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
		/// <summary>
		/// Appends the error with its time to ErrorLog.txt in the application's folder.
		/// </summary>
		public void WriteErrLog(string strLog)
		{ 
			System.IO.File.AppendAllText(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt"), System.DateTime.Now + " " + strLog + System.Environment.NewLine);
		}
	}
}
