using System.IO;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACConfiguration
{
	/// <summary>
	/// The configuration file Config\ACConfig.xml below the server path. Before it is first
	/// written, Read gives an empty ACConfig element.
	/// </summary>
	public class ACConfig : IACConfig
	{
		private string m_strServerPath;

		public void Initialize(string strServerPath, string strLocalPath)
		{
			m_strServerPath = strServerPath;
		}

		public string FileName
		{
			get
			{
				string strServerPath = string.IsNullOrEmpty(m_strServerPath) ? AscentInfo.ServerPath : m_strServerPath;
				return Path.Combine(Path.Combine(strServerPath, "Config"), "ACConfig.xml");
			}
		}

		public string Read()
		{
			string strFileName = FileName;
			return File.Exists(strFileName) ? File.ReadAllText(strFileName) : "<ACConfig />";
		}

		public void Write(string strXml)
		{
			string strFileName = FileName;
			Directory.CreateDirectory(Path.GetDirectoryName(strFileName));
			File.WriteAllText(strFileName, strXml);
		}
	}
}
