/*
 * Holds a stored procedure's name, a Create flag that starts as true, and an optional SqlCommand
 * that SetCommand supplies later. Parameters returns that command's parameter collection, or null
 * until a command has been set, and ToString returns the name.
 */
using System.Data.SqlClient;
using System.ComponentModel;

namespace DBHelper
{
	/// <summary>
	/// Summary description for StoredProc.
	/// </summary>
	[DefaultProperty("Name")]
	public class StoredProc
	{
		private string		name;
		private SqlCommand command;
		private bool create = true;

		public StoredProc(string name)
		{
			this.name = name;

		}

		public void SetCommand(SqlCommand com)
		{
			this.command = com;
		}

		[Bindable(true)]
		public SqlParameterCollection Parameters
		{
			get
			{
				if(command != null)
					return command.Parameters;
				return null;
			}
		}
	
		[Bindable(true)]
		public string Name
		{
			get
			{
				return this.name;
			}
		}

		[Bindable(true)]
		public bool Create
		{
			get
			{
				return this.create;
			}
			set
			{
				this.create = value;
			}
		}


		public override string ToString()
		{
			return name;
		}
		
	}
}
