using System;
using System.Reflection;
using System.Resources;

namespace Galtarix.RENLETEC.Error
{
	/// <summary>
	/// Resource manager of a module's texts. The base name is the resource's full name; it is
	/// looked up in the assembly of the derived class. A numbered text's key is its number.
	/// </summary>
	public class DorvolinResourceManager : ResourceManager
	{
		public DorvolinResourceManager(string strBaseName)
			: base(strBaseName, FindAssembly(strBaseName, Assembly.GetCallingAssembly()))
		{
		}

		/// <summary>
		/// The calling assembly when it holds the resource, else the loaded assembly that does.
		/// </summary>
		private static Assembly FindAssembly(string strBaseName, Assembly oCaller)
		{
			string strResource = strBaseName + ".resources";
			if (Array.IndexOf(oCaller.GetManifestResourceNames(), strResource) >= 0)
				return oCaller;
			foreach (Assembly oAssembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				if (!oAssembly.IsDynamic && Array.IndexOf(oAssembly.GetManifestResourceNames(), strResource) >= 0)
					return oAssembly;
			}
			return oCaller;
		}

		public string GetString(int nResId)
		{
			return GetString(nResId.ToString());
		}

		public static object[] GetObjArray(params object[] oaParams)
		{
			return oaParams;
		}

		/// <summary>
		/// Puts the product name in place of "{ProductName}".
		/// </summary>
		public static string ReplaceProductTokens(string strText)
		{
			if (string.IsNullOrEmpty(strText))
				return strText;
			return strText.Replace("{ProductName}", ACLog.Properties.Resources.ProductName);
		}
	}
}
