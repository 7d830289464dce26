using System.Collections;
using System.Collections.Generic;

namespace Galtarix.Collection
{
	/// <summary>A read-only collection of the product's COM objects (For Each, Count, Item).</summary>
	public interface IDorvolinCollection : IEnumerable
	{
		int Count { get; }
		object Item(int nIndex);
	}

	/// <summary>The collection that the database classes hand out.</summary>
	public class DorvolinCollection : IDorvolinCollection
	{
		private readonly List<object> m_oItems = new List<object>();

		internal void Add(object oItem)
		{
			m_oItems.Add(oItem);
		}

		public int Count
		{
			get { return m_oItems.Count; }
		}

		public object Item(int nIndex)
		{
			return m_oItems[nIndex];
		}

		public IEnumerator GetEnumerator()
		{
			return m_oItems.GetEnumerator();
		}
	}
}
