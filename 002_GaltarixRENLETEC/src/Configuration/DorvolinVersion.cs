/*
 * Splits a dotted version string and parses it into major, minor, service pack, fix pack, fix
 * number and build values, which stay at zero (fix number "0") when the string is null, empty or
 * too short.
 */
namespace Galtarix.RENLETEC.Configuration
{
	internal class DorvolinVersion
	{
		private int m_nMajor;
		private int m_nMinor;
		private int m_nServicePack;
		private int m_nFixPack;
		private int m_nBuild;
		private string m_strFixNumber = "0";

		public DorvolinVersion(string strDorvolinVersionNum)
		{
			ParseDorvolinVersion(strDorvolinVersionNum);
		}

		protected void ParseDorvolinVersion(string strDorvolinVersion)
		{
			if (string.IsNullOrEmpty(strDorvolinVersion))
				return;
			// With three to five parts the third part is the build; with six or more,
			// "1.2.3.4.5.6" gives ServicePack 3, FixPack 4, FixNumber "5" and Build 6, which
			// replaces the earlier value.
			string[] strParts = strDorvolinVersion.Split(".".ToCharArray());
			if (strParts.Length >= 1)
				Major = TryParseInt(strParts[0]);
			if (strParts.Length >= 2)
				Minor = TryParseInt(strParts[1]);
			if (strParts.Length >= 3)
				Build = TryParseInt(strParts[2]);
			if (strParts.Length >= 6)
			{
				ServicePack = TryParseInt(strParts[2]);
				FixPack = TryParseInt(strParts[3]);
				FixNumber = strParts[4];
				Build = TryParseInt(strParts[5]);
			}
		}

		protected int TryParseInt(string strNumber)
		{
			// A part that is not an integer, such as "x", yields 0.
			int nResult = 0;
			if (int.TryParse(strNumber, out nResult))
				return nResult;
			return 0;
		}

		public int Major { get { return m_nMajor; } set { m_nMajor = value; } }

		public int Minor { get { return m_nMinor; } set { m_nMinor = value; } }

		public int ServicePack { get { return m_nServicePack; } set { m_nServicePack = value; } }

		public int FixPack { get { return m_nFixPack; } set { m_nFixPack = value; } }

		public string FixNumber { get { return m_strFixNumber; } set { m_strFixNumber = value; } }

		public int Build { get { return m_nBuild; } set { m_nBuild = value; } }
	}
}
