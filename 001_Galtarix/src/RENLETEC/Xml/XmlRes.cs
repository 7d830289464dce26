namespace Galtarix.RENLETEC.Xml {
	/// <summary>
	/// This class is used to tie this module's error message file to the 
	/// exceptions that it throws.
	/// </summary>
	internal class XmlRes : Galtarix.RENLETEC.Error.DorvolinResourceManager {
		/// <summary>Constructor.</summary>
		public XmlRes() : base("Galtarix.RENLETEC.Xml.XmlRes") {}

		/// <summary>This module's ID string.</summary>
		internal static string cm_strModuleID = "Galtarix.RENLETEC.Xml";
	}
}
