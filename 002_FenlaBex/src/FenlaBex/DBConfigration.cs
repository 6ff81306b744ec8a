/*
 * Returns the ConnectionString app setting, or null when that key is absent.
 */
namespace FenlaBex
{
	public class DBConfigration
	{
		public DBConfigration()
		{

		}

		public string GetConnString()
		{
			return System.Configuration.ConfigurationManager.AppSettings["ConnectionString"];
		}
	}
}
