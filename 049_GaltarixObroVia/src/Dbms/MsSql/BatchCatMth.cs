/*
 * Reads SQL Server settings for the batch catalog from the BatchCat section of the INI file
 * BatchCat.mth, found under the server path's \BatchDB\Catalog folder. Each property reads the
 * file through INIFile when it is accessed. When DatabaseType is anything other than SqlServer,
 * the admin account and password are fixed to sa and DorvolinConfig.MsdePassword. Otherwise the
 * stored values are used, and the password is passed through EncodeString.
 */
using System;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.IO;
using Galtarix.RENLETEC.Configuration;
using System.IO;

namespace Galtarix.ObroVia.Dbms.MsSql;


internal class BatchCatMth
{
	private const string cm_strSection = "BatchCat";

	private const string cm_strVersion = "Version";

	private const string cm_strServer = "Server";

	private const string cm_strNetworkLibrary = "NetworkLibrary";

	private const string cm_strSystemAdminAccount = "SystemAdminAccount";

	private const string cm_strSystemAdminPassword = "SystemAdminPassword";

	private const string cm_strLocalDataDirectory = "LocalDataDirectory";

	private const string cm_strPasswordError = "EPWD";

	private const string cm_strDatabaseType = "DatabaseType";

	private const string cm_strAuthenticationType = "AuthenticationType";

	private const string cm_strAscentCaptureServer = "AscentCaptureServer";

	private const string cm_strDefaultSystemAdminAccount = "sa";

	private const string cm_strCatalogSubPath = "\\BatchDB\\Catalog\\";

	private const string cm_strMthFileName = "BatchCat.mth";

	private const string cm_strTmpFileName = "BatchCat.tmp";

	private const string cm_strDatabaseTypeSqlServer = "SqlServer";

	private const string cm_strAuthenticationTypeWindowsNT = "WindowsNT";

	private const string cm_strAuthenticationTypeSqlServer = "SqlServer";

	private INIFile m_oINI;

	private string m_strFileName = "";

	private string m_strCatalogPath = "";

	internal int Version => GetIntValue(cm_strVersion);

	internal string Server => GetStringValue(cm_strServer);

	internal string AscentCaptureServer => GetStringValue(cm_strAscentCaptureServer);

	internal string NetworkLibrary => GetStringValue(cm_strNetworkLibrary);

	internal string SystemAdminAccount
	{
		get
		{
			if (IsAscentCaptureDatabaseType())
			{
				return cm_strDefaultSystemAdminAccount;
			}
			return GetStringValue(cm_strSystemAdminAccount, cm_strDefaultSystemAdminAccount);
		}
	}

	/// <summary>
	/// A stored password that is empty, or equal to the placeholder default (compared ignoring
	/// case), counts as unset and yields MsdePassword.
	/// </summary>
	internal string SystemAdminPassword
	{
		get
		{
			string result = DorvolinConfig.MsdePassword;
			if (!IsAscentCaptureDatabaseType())
			{
				string strDefault = "FakeDefaultPassword";
				string stringValue = GetStringValue(cm_strSystemAdminPassword, strDefault);
				if (string.Compare(stringValue, strDefault, true) != 0)
				{
					result = EncodeString(stringValue);
				}
			}
			return result;
		}
	}

	internal string LocalDataDirectory => GetStringValue(cm_strLocalDataDirectory);

	internal string AuthenticationType => GetStringValue(cm_strAuthenticationType, cm_strAuthenticationTypeSqlServer);

	internal string FilePath => m_strFileName;

	/// <summary>
	/// Paths are joined by concatenation; for example, C:\Srv gives
	/// C:\Srv\BatchDB\Catalog\BatchCat.mth.
	/// </summary>
	internal BatchCatMth(string strServerPath)
	{
		m_strCatalogPath = strServerPath + cm_strCatalogSubPath;
		m_strFileName = Path.Combine(m_strCatalogPath, cm_strMthFileName);
		m_oINI = new INIFile(m_strFileName);
	}

	/// <summary>
	/// True for any DatabaseType other than SqlServer, including an empty one.
	/// </summary>
	private bool IsAscentCaptureDatabaseType()
	{
		return string.Compare(cm_strDatabaseTypeSqlServer, GetStringValue(cm_strDatabaseType), StringComparison.OrdinalIgnoreCase) != 0;
	}

	private string GetStringValue(string strKey)
	{
		return m_oINI.GetSetting(cm_strSection, strKey);
	}

	/// <summary>
	/// An empty setting yields strDefault.
	/// </summary>
	private string GetStringValue(string strKey, string strDefault)
	{
		string strValue = m_oINI.GetSetting(cm_strSection, strKey);
		if (strValue.Length == 0)
		{
			strValue = strDefault;
		}
		return strValue;
	}

	/// <summary>
	/// Returns 0 for an empty or unparsable value; for example, "3" gives 3 and "x" gives 0.
	/// </summary>
	private int GetIntValue(string strKey)
	{
		string strValue = m_oINI.GetSetting(cm_strSection, strKey);
		if (strValue.Length > 0)
		{
			try
			{
				return int.Parse(strValue);
			}
			catch (Exception)
			{
			}
		}
		return 0;
	}

	/// <summary>
	/// Characters outside 32–255 are left unchanged and do not advance the key. Every other
	/// character c becomes (287 − c) XOR key, with the key starting at 0 and then set to (key + 17)
	/// mod 32. Example: "A" (65) gives 222 XOR 0 = 222 and the key becomes 17, so a second "A"
	/// gives 222 XOR 17 = 207.
	/// </summary>
	private string EncodeString(string strEncodedPassword)
	{
		int nMinChar = 32;
		int nMaxChar = 255;
		int nKey = 0;
		int nKeyStep = 17;
		char[] array = strEncodedPassword.ToCharArray();
		for (int i = 0; i < array.Length; i++)
		{
			int nChar = array[i];
			if (nChar < nMinChar || nChar > nMaxChar)
			{
				continue;
			}
			int nValue = nMinChar + nMaxChar - nChar;
			array[i] = (char)(nValue ^= nKey);
			nKey = (nKey + nKeyStep) % nMinChar;
		}
		return new string(array);
	}
}
