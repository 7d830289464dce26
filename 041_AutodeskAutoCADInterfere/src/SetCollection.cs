using System;
using System.Collections;

namespace Autodesk.AutoCAD.Interfere
{
	/// <summary>
	/// This is an unsorted collection of unique items. 
	/// </summary>
	internal class SetCollection:ICollection
	{
			#region Member Variables
			/// <summary>
			/// Values are always null; only the keys carry data.
			/// </summary>
			protected Hashtable m_items = new System.Collections.Hashtable();
			#endregion //Member Variables

			#region ICollection implementation

			public bool IsSynchronized
			{
				get{return m_items.IsSynchronized;}
			}

			public int Count
			{
				get{return m_items.Count;}
			}

			public void CopyTo(Array array, int index)
			{
				this.m_items.Keys.CopyTo(array,index);
			}

			public object SyncRoot
			{
				get{return m_items.SyncRoot;}
			}

			#endregion //ICollection implementation

			#region IEnumerable implementation

			public IEnumerator GetEnumerator()
			{
				return this.m_items.Keys.GetEnumerator();
			}

			#endregion// IEnumerable implementation

			#region internal functions

			/// <summary>
			/// add an item to the collection
			/// </summary>
			/// <param name="item"></param>
			internal void Add(object item)
			{
				this.m_items[item] = null;
			}

			/// <summary>
			/// remove an item from the collection
			/// </summary>
			/// <param name="item"></param>
			internal void Remove(object item)
			{
				// Removing an absent item does nothing.
				this.m_items.Remove(item);
			}

			/// <summary>
			/// returns true if the item is in the collection.
			/// </summary>
			/// <param name="item"></param>
			/// <returns></returns>
			internal bool Contains(object item)
			{
				return this.m_items.ContainsKey(item);
			}

			/// <summary>
			/// returns a copy of this SetCollection. Note, that this is a shallow copy.
			/// </summary>
			/// <returns></returns>
			internal SetCollection Clone()
			{
				SetCollection setCol = new SetCollection();
				setCol.m_items = m_items.Clone() as Hashtable;
				return setCol;
			}

			internal void Clear()
			{
				this.m_items.Clear();
			}

			#endregion // internal functions
		}
}
