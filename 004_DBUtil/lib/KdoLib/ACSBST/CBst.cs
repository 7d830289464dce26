using System;
using System.Security.Cryptography;
using System.Text;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.ACSBST
{
	/// <summary>The security-boost object as COM clients (part 058) see it.</summary>
	public interface IBst
	{
		void Init(ref string strKey);
		void Boost();
		void Cleanup();
	}

	/// <summary>
	/// The security-boost settings of this machine: whether the capture services run under a
	/// boost account (GBWUI, domain\user) with its password (GBWUP), and whether the batch image
	/// folder is protected. They are kept in the product's registry key (SecurityBoost); the
	/// password is kept protected for the current user, with the key given to Init as its entropy.
	/// </summary>
	public class CBstClass : IBst
	{
		private const string cm_strSubKey = "SecurityBoost";
		private byte[] m_abyKey;

		/// <summary>Takes the caller's key; every other member needs it.</summary>
		public void Init(ref string strKey)
		{
			if (string.IsNullOrEmpty(strKey))
			{
				throw new ArgumentException("The security boost key is empty.", "strKey");
			}
			m_abyKey = Encoding.UTF8.GetBytes(strKey);
		}

		/// <summary>No account is taken on here (there is no Windows logon to change to); Init must have run.</summary>
		public void Boost()
		{
			CheckInit();
		}

		public void Cleanup()
		{
			m_abyKey = null;
		}

		public bool IsBoostEnabled()
		{
			CheckInit();
			return Read("Enabled") == "1";
		}

		public bool IsProtectBatchImageFolderEnabled()
		{
			CheckInit();
			return Read("ProtectBatchImageFolder") == "1";
		}

		/// <summary>The boost account, domain\user.</summary>
		public string GBWUI
		{
			get
			{
				CheckInit();
				return Read("User");
			}
		}

		/// <summary>The boost account's password; empty when none is kept or it was kept under another key.</summary>
		public string GBWUP
		{
			get
			{
				CheckInit();
				string strStored = Read("Password");
				if (strStored.Length == 0)
				{
					return string.Empty;
				}
				try
				{
					return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(strStored), m_abyKey, DataProtectionScope.CurrentUser));
				}
				catch (CryptographicException)
				{
					return string.Empty;
				}
			}
		}

		/// <summary>Writes the settings.</summary>
		public void SetBoost(bool bEnable, string strUser, string strPassword, bool bProtectBatchImageFolder)
		{
			CheckInit();
			AscentInfo.SetSubKeyValue(cm_strSubKey, "Enabled", bEnable ? "1" : "0");
			AscentInfo.SetSubKeyValue(cm_strSubKey, "User", strUser ?? string.Empty);
			AscentInfo.SetSubKeyValue(cm_strSubKey, "Password", !string.IsNullOrEmpty(strPassword)
				? Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(strPassword), m_abyKey, DataProtectionScope.CurrentUser)) : string.Empty);
			AscentInfo.SetSubKeyValue(cm_strSubKey, "ProtectBatchImageFolder", bProtectBatchImageFolder ? "1" : "0");
		}

		private static string Read(string strName)
		{
			return Convert.ToString(AscentInfo.GetSubKeyValue(cm_strSubKey, strName, string.Empty, false));
		}

		private void CheckInit()
		{
			if (m_abyKey == null)
			{
				throw new InvalidOperationException("The security boost object is not initialized.");
			}
		}
	}

	/// <summary>The name that part 004 creates the security-boost object by.</summary>
	public class CBst : CBstClass
	{
	}
}
