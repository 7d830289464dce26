using System.Collections;
using System.Collections.Generic;

namespace Galtarix.Collection
{
	/// <summary>A read-only collection of the product's COM objects (For Each).</summary>
	public interface IDorvolinCollection : IEnumerable
	{
	}

	/// <summary>The collection that the database classes hand out.</summary>
	public class DorvolinCollection : IDorvolinCollection
	{
		private readonly List<object> m_oItems = new List<object>();

		internal void Add(object oItem)
		{
			m_oItems.Add(oItem);
		}

		public IEnumerator GetEnumerator()
		{
			return m_oItems.GetEnumerator();
		}
	}
}
