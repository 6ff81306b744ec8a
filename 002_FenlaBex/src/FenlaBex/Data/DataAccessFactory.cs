/*
 * Builds a data-access object from a database kind and a connection string. DatabaseProperty
 * carries both values. CreateDataAccess switches on the kind to pick the implementation and hands
 * it only the connection string. A static default lets callers store the settings once and then
 * use the parameterless overload.
 */
namespace FenlaBex.Data
{
	#region DataAccessFactory
	public sealed class DataAccessFactory	
	{
		private DataAccessFactory() {}
		/// <summary>
		/// Shared process-wide. Until it is set, it holds default struct values: a null connection
		/// string and MSSQLServer, the first enum member.
		/// </summary>
		private static DatabaseProperty defaultDatabaseProperty;

		public static DatabaseProperty DefaultDatabaseProperty
		{
			get
			{
				return defaultDatabaseProperty;
			}
			set
			{
				defaultDatabaseProperty = value;
			}
		}

		public static BaseDataAccess CreateDataAccess(DatabaseProperty pp)
		{
			switch(pp.DatabaseType)
			{
				case DatabaseType.MSSQLServer:
					return new SQLProcDataAccess( pp.ConnectionString);
				case DatabaseType.Oracle:
					return new OracleDataAccess( pp.ConnectionString);
				case DatabaseType.OleDBSupported:
					return new OleDBDataAccess( pp.ConnectionString);
				// Any integer cast to DatabaseType outside the three members ends up here and gets
				// the SQL Server implementation.
				default :
					return new SQLProcDataAccess( pp.ConnectionString);
			}
		}

		public static BaseDataAccess CreateDataAccess()
		{
			return CreateDataAccess(defaultDatabaseProperty);
		}
	}

	#endregion

    public enum DatabaseType
    {
        MSSQLServer,
        Oracle,
        OleDBSupported
    }

    #region DatabaseProperty
    /// <summary>
    /// A value type, so assignment copies its fields, and editing a copy leaves
    /// DefaultDatabaseProperty unchanged.
    /// </summary>
    public struct DatabaseProperty
    {
        private string m_ConnectionString;
        private DatabaseType m_DatabaseType;
        private string m_UserID;
        private string m_Password;

        public string ConnectionString
        {
            get
            {
                return m_ConnectionString;
            }
            set
            {
                m_ConnectionString = value;
            }
        }

        public DatabaseType DatabaseType
        {
            get
            {
                return m_DatabaseType;
            }
            set
            {
                m_DatabaseType = value;
            }
        }

        public string UserID
        {
            get
            {
                return m_UserID;
            }
            set
            {
                m_UserID = value;
            }
        }

        public string Password
        {
            get
            {
                return m_Password;
            }
            set
            {
                m_Password = value;
            }
        }
    }
    #endregion
}
