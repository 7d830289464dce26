using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security;
using System.Text;
using Galtarix.IKdoLib;
using Galtarix.RENLETEC.Login.LoginCommon;
using Galtarix.RENLETEC.Login.Server.Profiles;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.PFCapture
{
	/// <summary>The tables whose rights a profile grants.</summary>
	public enum TableType
	{
		ttBatchClass = 1,
		App = 3
	}

	/// <summary>The rights on a table: opening (using) it and adding to it (administering).</summary>
	public enum ProfileRight
	{
		prOpen = 1,
		prAdd = 2
	}

	/// <summary>
	/// The user logon and rights check of the capture modules, over the user profiles of the
	/// configured database (KGlobal.EnableUserProfiles, UserProfile, ProfileRight, ProfileMember)
	/// and part 001's UserTable. Without user profiles every user is the administrator (profile 1).
	/// The user who logs on is kept for the process, so that later checks know who it is.
	/// </summary>
	public class ProfileCapture : IDisposable
	{
		private const int cm_nAdministratorProfile = 1;
		private static string sm_strLoggedOnUser;
		private KdoDatabase m_oDatabase;
		private UserTable m_oUserTable;

		/// <summary>The module (Process.UniqueID) whose use the logon checks; that of the program by default.</summary>
		public string ModuleUniqueID { get; set; } = Path.GetFileName((Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).Location).ToLowerInvariant();

		/// <summary>The module (Process.ProcessID) whose use the logon checks: sets ModuleUniqueID from the Process table.</summary>
		public int ProcessID
		{
			set
			{
				using (KdoRecordset oRs = m_oDatabase.QueryParameters("SELECT UniqueID FROM Process WHERE ProcessID = @p0", value))
				{
					if (!oRs.EOF)
					{
						ModuleUniqueID = oRs.FieldValueString(0);
					}
				}
			}
		}

		/// <summary>
		/// Records a logon (action 2; Param1 "1" when it was let in, "0" when refused) in the
		/// statistics' administration audit, where the database tracks users (KGlobal.UserTracking).
		/// </summary>
		public void AuditLogon(string strUserID, string strPassword, bool bSuccess)
		{
			using (BCDBCom.BatchCatDBClient oCatalog = new BCDBCom.BatchCatDBClient())
			{
				oCatalog.OpenDatabase();
				if (!oCatalog.IsUserTrackingEnabled())
				{
					return;
				}
				oCatalog.InsertActionAudit(new BCDBCom.ActionAuditRecord
				{
					ActionKey = 2, ActionDateTime = DateTime.Now, ModuleName = Path.GetFileNameWithoutExtension(ModuleUniqueID), ModuleUniqueID = ModuleUniqueID,
					UserID = string.IsNullOrEmpty(strUserID) ? sm_strLoggedOnUser : strUserID, WindowsUserID = Environment.UserName,
					MachineName = Environment.MachineName, StationID = Environment.MachineName, Param1 = bSuccess ? "1" : "0"
				});
			}
		}

		/// <summary>Logs the user of this process off.</summary>
		public void Logout()
		{
			Logoff();
		}

		/// <summary>Opens the configured database's user profiles.</summary>
		public void InitProfileCapture()
		{
			Dispose();
			m_oDatabase = new KdoDatabase();
			m_oDatabase.Open();
			m_oUserTable = new UserTable(new BatchCatProfiles(m_oDatabase));
		}

		private UserTable Users
		{
			get
			{
				if (m_oUserTable == null)
				{
					throw new InvalidOperationException("InitProfileCapture was not called.");
				}
				return m_oUserTable;
			}
		}

		/// <summary>
		/// Logs the user on. Without user profiles anyone is let in. Without a user name, the user
		/// who already logged on in this process stays, or (bCanPrompt) the user is asked, three
		/// times at most; otherwise the name, password and module must fit a profile.
		/// </summary>
		public bool ValidateUser(bool bCanPrompt, string strUserID, string strPassword)
		{
			if (!Users.IsProfilesFeatureEnabled())
			{
				return true;
			}
			if (!string.IsNullOrEmpty(strUserID))
			{
				return Logon(strUserID, strPassword);
			}
			if (sm_strLoggedOnUser != null || !bCanPrompt)
			{
				return sm_strLoggedOnUser != null;
			}
			string strMessage = string.Empty;
			for (int nTry = 0; nTry < 3; nTry++)
			{
				using (LogonForm frmLogon = new LogonForm(strMessage))
				{
					if (frmLogon.ShowDialog() != System.Windows.Forms.DialogResult.OK)
					{
						return false;
					}
					if (Logon(frmLogon.UserID, frmLogon.Password))
					{
						return true;
					}
				}
				strMessage = "The user ID or password is not valid.";
			}
			return false;
		}

		private bool Logon(string strUserID, string strPassword)
		{
			try
			{
				IUserProfileInfo oProfile = Users.ValidateLogin(strUserID, strPassword ?? string.Empty, ModuleUniqueID);
				sm_strLoggedOnUser = oProfile.UserID;
				return true;
			}
			catch (InvalidLoginException)
			{
				return false;
			}
			catch (NoAccessException)
			{
				return false;
			}
		}

		/// <summary>The profile of the logged-on user; the administrator's without user profiles, 0 when nobody logged on.</summary>
		public int UserProfileID
		{
			get
			{
				if (!Users.IsProfilesFeatureEnabled())
				{
					return cm_nAdministratorProfile;
				}
				if (sm_strLoggedOnUser == null)
				{
					return 0;
				}
				return ProfileKey(sm_strLoggedOnUser);
			}
		}

		/// <summary>
		/// On batch classes, opening needs the administration or the utility right, adding the
		/// administration right (RightIDsENUM). Without user profiles every right is held.
		/// </summary>
		public bool HasRight(TableType eTable, string strRight)
		{
			if (!Users.IsProfilesFeatureEnabled())
			{
				return true;
			}
			IUserProfileInfo oProfile = sm_strLoggedOnUser == null ? null : Users.GetProfileInfoForUser(sm_strLoggedOnUser);
			if (oProfile == null)
			{
				return false;
			}
			int[] anRights = oProfile.GetRights();
			bool bAdmin = anRights.Contains((int)RightIDsENUM.AdminRight);
			if (strRight == ((int)ProfileRight.prAdd).ToString())
			{
				return bAdmin;
			}
			return bAdmin || anRights.Contains((int)RightIDsENUM.UtilityRight);
		}

		/// <summary>Forgets the user who logged on in this process.</summary>
		public static void Logoff()
		{
			sm_strLoggedOnUser = null;
		}

		private int ProfileKey(string strUserID)
		{
			using (KdoRecordset oRs = m_oDatabase.OpenRecordset("SELECT ProfilePrimaryKey, UserID FROM UserProfile WHERE IsGroup = 0"))
			{
				for (; !oRs.EOF; oRs.MoveNext())
				{
					if (string.Equals(oRs.FieldValueString(1), strUserID, StringComparison.OrdinalIgnoreCase))
					{
						return oRs.FieldValueLong(0);
					}
				}
			}
			return 0;
		}

		public void Dispose()
		{
			m_oUserTable = null;
			if (m_oDatabase != null)
			{
				m_oDatabase.Close();
				m_oDatabase = null;
			}
		}

		/// <summary>The user profiles of the database as the XML (UPR) that part 001's UserTable reads.</summary>
		private class BatchCatProfiles : IBatchCat
		{
			private readonly KdoDatabase m_oDatabase;

			internal BatchCatProfiles(KdoDatabase oDatabase)
			{
				m_oDatabase = oDatabase;
			}

			public DataElement GetUPRElement(DateTime dtmLastUpdated, ref DateTime dtmCurrent)
			{
				StringBuilder oXml = new StringBuilder("<UPR>");
				oXml.Append("<KGlobal EnableUserProfiles=\"").Append(Scalar("SELECT EnableUserProfiles FROM KGlobal")).Append("\"/>");
				oXml.Append("<RightTableTypes><RightTableType Table_Name=\"Process\" RightTableType=\"1\"/><RightTableType Table_Name=\"BatchDefID\" RightTableType=\"2\"/><RightTableType Table_Name=\"Rights\" RightTableType=\"3\"/></RightTableTypes>");
				Rows(oXml, "Relationships", "Relationship", "SELECT ProfilePrimaryKey, RightTablePrimaryKey, RightTableType FROM ProfileRight");
				Rows(oXml, "Users", "User", "SELECT ProfilePrimaryKey, UserID, Name, Description, Pwd FROM UserProfile WHERE IsGroup = 0");
				// Part 001 needs at least one membership: each user also stands as a member of its own profile.
				Rows(oXml, "MemberUsers", "MemberUser", "SELECT UserProfilePrimaryKey, GroupProfilePrimaryKey FROM ProfileMember UNION ALL SELECT ProfilePrimaryKey, ProfilePrimaryKey FROM UserProfile WHERE IsGroup = 0");
				Rows(oXml, "Processes", "Process", "SELECT ProcessID, UniqueID FROM Process");
				Rows(oXml, "BatchClassIDs", "BatchClassID", "SELECT BatchDefID, Deleted, LastPublished FROM BatchDef");
				oXml.Append("</UPR>");
				DataElement oElement = new DataElement();
				oElement.SetXmlString(oXml.ToString());
				dtmCurrent = DateTime.Now;
				return oElement;
			}

			private int Scalar(string strSQL)
			{
				using (KdoRecordset oRs = m_oDatabase.OpenRecordset(strSQL))
				{
					return oRs.EOF ? 0 : oRs.FieldValueLong(0);
				}
			}

			private void Rows(StringBuilder oXml, string strList, string strElement, string strSQL)
			{
				oXml.Append('<').Append(strList).Append('>');
				using (KdoRecordset oRs = m_oDatabase.OpenRecordset(strSQL))
				{
					string[] astrNames = oRs.FieldNames.ToArray();
					for (; !oRs.EOF; oRs.MoveNext())
					{
						oXml.Append('<').Append(strElement);
						for (int i = 0; i < astrNames.Length; i++)
						{
							oXml.Append(' ').Append(astrNames[i]).Append("=\"").Append(SecurityElement.Escape(oRs.FieldValueString(i))).Append('"');
						}
						oXml.Append("/>");
					}
				}
				oXml.Append("</").Append(strList).Append('>');
			}

			public string ChangePassword(string strUserId, string strCurrentPassword, string strNewPassword, string strLocale)
			{
				throw new NotSupportedException();
			}

			public bool IsPasswordChangeSupported()
			{
				return false;
			}

			public int GetUniqueSessionId()
			{
				return 0;
			}
		}
	}
}
