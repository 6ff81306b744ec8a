/*
 * Keeps an ordered, typed list of StoredProc objects on top of CollectionBase. Lookups by name
 * scan the list in order and return the first match. Adding by name skips any name that starts
 * with "dt_", while the StoredProc overloads add whatever they are given, duplicates included. The
 * nested Enumerator wraps the base list's enumerator, so foreach over the collection yields
 * StoredProc items without casts.
 */
using System;
using System.Collections;
using System.Data.SqlClient;

namespace DBHelper
{
	public class SPCollection : CollectionBase
	{
		public SPCollection( )
	    {
	    }

        
		public SPCollection( StoredProc[ ] items )
		{
			// Calling the virtual AddRange here runs any override before a derived constructor
			// body has run.
			AddRange( items );
		}

		public SPCollection( SPCollection items )
		{
			AddRange( items );
		}

		public virtual void AddRange( StoredProc[ ] items )
		{
			// A null array or collection throws in the foreach, after no items have been added.
			foreach ( StoredProc item in items )
			{
				List.Add( item );
			}
		}

		public virtual void AddRange( SPCollection items )
		{
			foreach ( StoredProc item in items )
			{
				List.Add( item );
			}
		}



		public void Add(string name)
		{
			// StartsWith is case-sensitive, so "dt_x" is skipped but "DT_x" is added; a null name
			// throws.
			if(!name.StartsWith("dt_"))
				this.Add(new StoredProc(name));
		}

		public virtual void Add( StoredProc value )
		{
			List.Add( value );
		}

		public bool Contains(string name)
		{
			// Uses ordinal string ==, so "Foo" and "foo" differ; an empty collection gives false.
			foreach(StoredProc sp in this)
				if(sp.Name == name)
					return true;
			return false;
		}

		public virtual bool Contains( StoredProc value )
		{
			return List.Contains( value );
		}


		public virtual int IndexOf( StoredProc value )
		{
			return List.IndexOf( value );
		}


		public virtual void Insert( int index, StoredProc value )
		{
			List.Insert( index, value );
		}


		public virtual StoredProc this[ int index ]
		{
			get { return (StoredProc) List[ index ]; }
			set { List[ index ] = value; }
		}
		
		public StoredProc this[ string name ]
		{
			get 
			{
				// Returns the first StoredProc whose name matches exactly, or null when none does.
				foreach(StoredProc sp in this)
					if(sp.Name == name)
					return sp;
				return null;
			}
		}

		public virtual void Remove( StoredProc value )
		{
			List.Remove( value );
		}


		/// <summary>
		/// new hides CollectionBase.GetEnumerator, so foreach on an SPCollection-typed variable
		/// binds here and gets a typed Current.
		/// </summary>
		public virtual new Enumerator GetEnumerator( )
		{
			return new Enumerator( this );
		}



		/// <summary>
		/// Summary description for Enumerator.
		/// </summary>
		public class Enumerator : IEnumerator
		{
			private IEnumerator wrapped;

			public Enumerator( SPCollection collection )
			{
				// The cast reaches the base list's enumerator; calling this class's own
				// GetEnumerator here would construct another Enumerator and recurse.
				this.wrapped = ( (CollectionBase) collection ).GetEnumerator( );
			}

			public StoredProc Current
			{
				get { return (StoredProc) ( wrapped.Current ); }
			}

			object IEnumerator.Current
			{
				get { return (StoredProc) ( wrapped.Current ); }
			}

			public bool MoveNext( )
			{
				return wrapped.MoveNext( );
			}

			public void Reset( )
			{
				wrapped.Reset( );
			}
		}
	}
}
