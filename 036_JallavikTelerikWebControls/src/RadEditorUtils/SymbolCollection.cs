using System;
using System.Collections;
using System.Web;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Ordered list of characters. Duplicates are allowed.
	/// </summary>
	[Serializable()]
	public class SymbolCollection : System.Collections.CollectionBase
	{

		public SymbolCollection()
		{
		}

		public SymbolCollection(SymbolCollection coll)
		{
			this.InnerList.AddRange(coll);
		}

		// Returns an item from the collection by index
		public char this[int index]
		{
			get
			{
				return (char)List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		#region Methods of changing the collection

		// Adds an Item to the collection
		public virtual void Add(char symbol)
		{
			// Call the list's Add method
			List.Add( symbol );
		}	

		/// <summary>
		/// Appends the characters in order. A null array throws before anything is added.
		/// </summary>
		public virtual void Add(char[] symbols)
		{
			for ( int i = 0; i < symbols.Length; ++i )
			{
				// Call the list's Add method
				List.Add( symbols[i] );
			}
		}	

		/// <summary>
		/// A null string throws. An empty string adds nothing.
		/// </summary>
		public virtual void Add(string symbols)
		{
			Add(symbols.ToCharArray());
		}

		// Removes a symbol from the collection
		public virtual void Remove(char symbol)
		{
			// Calls the base Collection object's Remove method
			List.Remove(symbol);
		}

		// Returns True if the collection contains a particular symbol
		public bool Contains(char symbol)
		{
			return List.Contains(symbol);
		}

		#endregion //  Methods of changing the collection

		public int IndexOf(char symbol) 
		{
			return List.IndexOf(symbol);
		}

		#region Overridden methods
		/// <summary>
		/// Only boxed char values may be inserted or set.
		/// </summary>
		protected override void OnValidate(object value)
		{
			// Call the base class's method
			base.OnValidate(value);

			// Make sure the object being added is a char
			if ( !(value is char) )
			{
				throw new ArgumentException("Collection only supports char objects.");
			}
		}
		#endregion //  Overridden methods

		/// <summary>
		/// Writes the characters as a script array, e.g. ['a','b']. Characters are not escaped, so
		/// a quote or a backslash breaks the quoting.
		/// </summary>
		internal void WriteTo(JavaScriptWriter writer)
		{
			writer.Write("[");
			for ( int i = 0; i < Count; ++i )
			{
				if ( i > 0 ) writer.Write(",");
				writer.Write("'{0}'", this[i].ToString());
			}
			writer.Write("]");
		}

	}
}
