/*
 * Maps SqlDbType values to .NET Type objects through a typed wrapper over DictionaryBase's
 * hashtable. Add throws when the key is already present, while the indexer setter overwrites it.
 * Contains and ContainsKey make the same check, and ContainsValue compares every stored value with
 * ==.
 */
using System;
using System.Collections;
using System.Data;


namespace DBHelper
{
	public class SqlDbTypeToTypeAssociation : DictionaryBase
	{
		public SqlDbTypeToTypeAssociation()
		{
		}

		public virtual Type this[ SqlDbType key ]
		{
			// A missing key gives null rather than an exception, because the underlying hashtable
			// returns null.
			get { return (Type) Dictionary[ key ]; }
			set { Dictionary[ key ] = value; }
		}


		public virtual void Add( SqlDbType key, Type value )
		{
			Dictionary.Add( key, value );
		}


		public virtual bool Contains( SqlDbType key )
		{
			return Dictionary.Contains( key );
		}


		public virtual bool ContainsKey( SqlDbType key )
		{
			return Dictionary.Contains( key );
		}


		public virtual bool ContainsValue( Type value )
		{
			foreach ( Type item in Dictionary.Values )
			{
				if ( item == value ) return true;
			}
			return false;
		}


		public virtual void Remove( SqlDbType key )
		{
			Dictionary.Remove( key );
		}


		public virtual ICollection Keys
		{
			get { return Dictionary.Keys; }
		}


		public virtual ICollection Values
		{
			get { return Dictionary.Values; }
		}
	}
}
