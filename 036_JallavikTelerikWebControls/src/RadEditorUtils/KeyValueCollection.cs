using System;
using System.Collections;
using System.Web;

namespace Jallavik.Telerik.WebControls.RadEditorUtils
{
	/// <summary>
	/// Ordered list of string pairs. Keys are not kept unique: Add never checks for an existing
	/// key, and lookups by key return the first match.
	/// </summary>
	[Serializable()]
	public class KeyValueCollection : System.Collections.CollectionBase
	{

		public KeyValueCollection()
		{
		}

		/// <summary>
		/// Copies the item references, so both collections share the same KeyValueItem objects. A
		/// null argument throws.
		/// </summary>
		public KeyValueCollection(KeyValueCollection coll)
		{
			this.InnerList.AddRange(coll);
		}

		// Returns an item from the collection by index
		public KeyValueItem this[int index]
		{
			get
			{
				return (KeyValueItem)List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		// Returns an item from the collection given a key
		public string this[string key]
		{
			get
			{
				KeyValueItem item = FindItem(key);
				if (item != null)
				{
					return item.Value;
				}

				return null;
			}
			set
			{
				// The string setter updates the first item with this key, or appends a new pair if
				// there is none.
				KeyValueItem item = FindItem(key);
				if (item != null)
				{
					item.Value = value;
				}
				else
				{
					Add(key, value);
				}
			}
		}

		#region Methods of changing the collection

		// Adds an Item to the collection
		public virtual void Add(string key, string value)
		{
			// Call the list's Add method
			List.Add( new KeyValueItem(key, value) );
		}

		/// <summary>
		/// Adding an item whose key already exists leaves two entries with that key.
		/// </summary>
		public virtual void Add(KeyValueItem item)
		{
			// Call the list's Add method
			List.Add( item );
		}

		// Removes an item from the collection
		public virtual void Remove(string key)
		{
			// Overload that calls the base Collection object's RemoveAt method
			List.RemoveAt(IndexOf(key));
		}

		/// <summary>
		/// Removes the first item that Equals this one. Since Equals is not overridden, this
		/// compares references.
		/// </summary>
		public virtual void Remove(KeyValueItem item)
		{
			// Calls the base Collection object's Remove method
			List.Remove(item);
		}

		// Returns True if the collection contains a particular item
		public bool Contains(string key)
		{
			return (FindItem(key) != null);
		}

		public bool Contains(KeyValueItem item)
		{
			return List.Contains(item);
		}
		#endregion //  Methods of changing the collection

		/// <summary>
		/// Case-sensitive, culture-aware match. It returns -1 when nothing matches, and it throws
		/// if a stored key is null.
		/// </summary>
		public int IndexOf(string key) 
		{
			for (int i = 0; i < Count; i++)
			{
				if (this[i].Key.CompareTo(key) == 0)
				{
					return i;
				}
			}  
			return -1;
		}

		// Look for an item in the collection
		public KeyValueItem FindItem(string key)
		{
			int index = IndexOf(key);
			// The range check turns the -1 "not found" result into null.
			if (0 <= index && index < Count)
			{
				return this[index];
			}
			return null;
		}

		#region Overridden methods
		/// <summary>
		/// Runs on every insert and set through List, so only KeyValueItem objects can enter the
		/// collection.
		/// </summary>
		protected override void OnValidate(object item)
		{
			// Call the base class's method
			base.OnValidate(item);

			// Make sure the object being added is a KeyValueItem
			if ( !(item is KeyValueItem) )
			{
				throw new ArgumentException("Collection only supports KeyValueItem objects.");
			}
		}
		#endregion //  Overridden methods

		public class KeyValueItem : IComparable
		{
			string _key;
			string _value;

			public string Key
			{
				get
				{
					return _key;
				}
				set
				{
					_key = value;
				}
			}

			public string Value
			{
				get
				{
					return _value;
				}
				set
				{
					_value = value;
				}
			}

			public KeyValueItem()
			{
			}

			public KeyValueItem(string key, string value)
			{
				_key = key;
				_value = value;
			}

			#region IComparable Members

			/// <summary>
			/// Orders by Key, then by Value when the keys are equal. A null Value on this item
			/// throws when the keys match.
			/// </summary>
			public int CompareTo(object obj)
			{
 				if( !(obj is KeyValueCollection.KeyValueItem) )
				{
					throw new ArgumentException( "Can compare only to objects of type KeyValueItem" );
				}
				KeyValueCollection.KeyValueItem otherItem = obj as KeyValueCollection.KeyValueItem;
				if( this.Key == otherItem.Key)
				{
					return this.Value.CompareTo( otherItem.Value );
				}
				return this.Key.CompareTo( otherItem.Key );
			}

			#endregion
		}
	}
}
