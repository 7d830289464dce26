using System;
using System.IO;

namespace Galtarix.RENLETEC.IO
{
	/// <summary>
	/// Reads settings of an INI file ([Section] lines, then Key=Value lines). Section and key
	/// names ignore case; a missing file, section or key gives an empty string.
	/// </summary>
	public class INIFile
	{
		private readonly string m_strFileName;

		public INIFile(string strFileName)
		{
			m_strFileName = strFileName;
		}

		public string GetSetting(string strSection, string strKey)
		{
			if (!File.Exists(m_strFileName))
				return "";
			bool bInSection = false;
			foreach (string strRawLine in File.ReadAllLines(m_strFileName))
			{
				string strLine = strRawLine.Trim();
				if (strLine.StartsWith("[") && strLine.EndsWith("]"))
				{
					bInSection = string.Equals(strLine.Substring(1, strLine.Length - 2).Trim(), strSection, StringComparison.OrdinalIgnoreCase);
					continue;
				}
				int nEquals = strLine.IndexOf('=');
				if (bInSection && nEquals > 0
					&& string.Equals(strLine.Substring(0, nEquals).Trim(), strKey, StringComparison.OrdinalIgnoreCase))
				{
					return strLine.Substring(nEquals + 1).Trim();
				}
			}
			return "";
		}
	}
}
