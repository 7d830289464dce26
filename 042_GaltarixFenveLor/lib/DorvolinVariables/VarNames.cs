/*
 * Lists the variables' local names. The array is built once, when the object is created, so it
 * keeps the names of the product language at that moment.
 */
using System.Collections;
using System.Runtime.InteropServices;
using Galtarix.IDorvolinVariables;

namespace Galtarix.DorvolinVariables
{
	/// <summary>The names of the engine's variables in the product's language.</summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	public class VarNames : IVarNames, IEnumerable
	{
		private readonly string[] m_astrNames = VariableInterface.LocalNames();

		public string this[int nIndex]
		{
			// An index outside 0 to Count - 1 throws IndexOutOfRangeException.
			get { return m_astrNames[nIndex]; }
		}

		public int Count
		{
			get { return m_astrNames.Length; }
		}

		public IEnumerator GetEnumerator()
		{
			return m_astrNames.GetEnumerator();
		}
	}
}
