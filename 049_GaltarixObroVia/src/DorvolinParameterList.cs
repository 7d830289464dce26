namespace Galtarix.ObroVia {
    using System;
    using System.Runtime.InteropServices;
    using System.Collections;
    using System.Text;

	using Galtarix.IObroVia;

	/// <summary>
	/// DorvoLin compliant ADO.NET OleDb ParameterList class. This class is the implementation of IDorvolinParameterList.
	/// </summary>
	[ComVisible(true)]
	[Guid("AC06FDDD-5340-4823-A84F-B0FB0C0CFCB5")]
	[ClassInterface(ClassInterfaceType.None)]
    [ProgId("ObroVia.DorvolinParameterList")]
    public class DorvolinParameterList : IDorvolinParameterList
	{
        #region Member variables
        private ArrayList m_oList;
        private bool m_bHasOutParameter;
		private bool m_bHasEmbededOutputParameter;
		private int m_nSize;

		#endregion

        #region Constructor

        /// <summary>
		/// Constructor.
		/// </summary>
		public DorvolinParameterList()
		{
			this.m_oList = new System.Collections.ArrayList();
		}
		#endregion

        #region IDorvolinParameterList Members

        /// <summary>
		/// Number of parameters.
		/// </summary>
		public int Count
		{
			 get {return this.m_oList.Count; }
		}
		
		/// <summary>
		/// Add the parameter object.
		/// </summary>
		/// <param name="oParameter">A <b>DorvolinParameter</b> object.</param>
		public void Add(DorvolinParameter oParameter)
		{
			// The flags only ever change from false to true and are never cleared.
			if (oParameter.Direction == DorvolinParameterDirection.INPUTOUTPUT
				|| oParameter.Direction == DorvolinParameterDirection.OUTPUT)
			{
				this.m_bHasOutParameter = true; 
			}
			if (oParameter.Direction == DorvolinParameterDirection.EMBEDEDOUTPUT
				|| oParameter.Direction == DorvolinParameterDirection.EMBEDEDINPUTOUTPUT)
			{
				// Embedded output directions also set the general output flag, so HasOutParameter
				// is true whenever HasEmbededOutputParameter is true.
				this.m_bHasOutParameter = true;
				this.m_bHasEmbededOutputParameter = true;
			}

			m_oList.Add(
				oParameter);

			// Each parameter's Length is added once per Add call, so adding the same parameter
			// twice counts its length twice. The total is never reduced, since the list has no
			// removal.
			this.m_nSize += oParameter.Length;
		}
  
		/// <summary>
		/// Indexer
		/// </summary>
		public IDorvolinParameter this[int nIndex]
		{
			get 
			{ 
				// An index outside 0 to Count - 1 throws ArgumentOutOfRangeException from the
				// ArrayList.
				return (IDorvolinParameter)this.m_oList[nIndex];
			}
		}

		/// <summary>
		/// Get the parameter object.
		/// </summary>
		/// <param name="strName">A <b>string</b> that contains the parameter name.</param>
		/// <returns>Return the parameter object(DorvolinParameter).</returns>
		public IDorvolinParameter GetParameter(string strName)
		{
			for (int i = 0; i < this.m_oList.Count; i ++)
			{
				// Both names are lowered before comparing, so "@Id" and "@ID" match. The first
				// match in insertion order wins when names repeat. A null strName or null
				// parameter name throws.
				if (strName.ToLower().CompareTo(this[i].Name.ToLower()) == 0)
				{
					return this[i];
				}
			}
			// Null is returned rather than throwing when no name matches, including on an empty
			// list.
			return null;
		}
		
		/// <summary>
		/// True if the parameter list has output parameters.
		/// </summary>
		public bool HasOutParameter
		{
			get 
			{ 
				return this.m_bHasOutParameter; 
			}
		}

		/// <summary>
		/// Gets the total size of all parameters in the list.
		/// This value is referenced for performing a transaction.
		/// </summary>
		public int TransactionCacheSize
		{
			get
			{
				return this.m_nSize;
			}
		}

		/// <summary>
		/// Returns a string that represents the current object.
		/// </summary>
		/// <returns>Return a System.String that represents the current System.Object.</returns>
		public override string ToString()
		{
			StringBuilder oSB = new StringBuilder();
			string strSep = "";
			foreach (IDorvolinParameter oParameter in this.m_oList)
			{
				oSB.AppendFormat("{0}{1}", strSep, oParameter.ToString());
				// The separator is set only after the first item, so parameters are joined as "a,
				// b, c" with no leading comma. An empty list gives an empty string.
				strSep = ", ";
			}
			return oSB.ToString();
		}

		/// <summary>
		/// Has an output parameter that contains output data.
		/// </summary>
		public bool HasEmbededOutputParameter
		{
			get 
			{ 
				return this.m_bHasEmbededOutputParameter; 
			}
		}

        #endregion
    }
}
