using System;
using System.Collections;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Login.LoginCommon;
using Galtarix.RENLETEC.Strings;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.RENLETEC.Login.Server.Profiles
{
	[System.CLSCompliant(true)]
	public class UserTable
	{
		// The Hashtables are keyed for fast lookups (faster than going through an ArrayList).
		private IBatchCat m_oBatchCat;

		private InsensitiveHash m_oUserHash = new InsensitiveHash();

		private bool m_bProfileEnabled;

		private System.DateTime m_dtmLastUpdated = new System.DateTime(0);

		public UserTable(IBatchCat oBatchCat)
		{
			m_oBatchCat = oBatchCat;
		}

		/// <summary>
		/// Validates that the login is valid, and returns a IUserProfileInfo object for the given user
		/// or throws an exception.
		/// </summary>
		/// <param name="strUserID">the UserID for the user.</param>
		/// <param name="strPassword">the unencrypted password.</param>
		/// <param name="strModuleUniqueId">The Module Unique Id.</param>
		/// <returns>The IUserProfileInfo based on the login.  Must be non null.</returns>
		/// <exception cref="InvalidLoginException">The login and password are not valid.  So throw an error and disallow access.</exception>
		public virtual IUserProfileInfo ValidateLogin(string strUserID, string strPassword, string strModuleUniqueId)
		{
			lock (this)
			{
				UpdateUPR();
				
				var oProfileWrap = (AutoSynchUserProfile) m_oUserHash.Get(strUserID);
				
				if (oProfileWrap == null || !oProfileWrap.ValidatePassword(strPassword))
				{
					throw new InvalidLoginException(this);
				}
				else if (!oProfileWrap.ValidateModule(strModuleUniqueId))
				{
					throw new NoAccessException(this);
				}
				else
				{
					return oProfileWrap;
				}
			}
		}

		/// <summary>
		/// Returns the a IUserProfileInfo from the give UserID.  If this is not found then returns null.
		/// </summary>
		public virtual IUserProfileInfo GetProfileInfoForUser(string strUserId)
		{
			lock (this)
			{
				UpdateUPR();
				return (IUserProfileInfo) m_oUserHash.Get(strUserId);
			}
		}

		/// <summary>
		/// Checks to see if the user profiles feature is enabled.
		/// </summary>
		/// <returns>True if it is enabled.</returns>
		public virtual bool IsProfilesFeatureEnabled()
		{
			lock (this)
			{
				UpdateUPR();
				return m_bProfileEnabled;
			}
		}

		public System.DateTime GetLastUpdate()
		{
			lock (this)
			{
				return m_dtmLastUpdated;
			}
		}

		private void UpdateUPR()
		{
			lock (this)
			{
				ProfileXml oProfileXml = new ProfileXml(m_oBatchCat);
				if (oProfileXml.GetNewFile(ref m_dtmLastUpdated))
				{
					m_bProfileEnabled = oProfileXml.AreProfilesEnabled();
					
					if (!m_bProfileEnabled)
					{
						return ;
					}
					
					m_oUserHash = new InsensitiveHash();

					var oUserEnum = oProfileXml.GetUsersEnumerator();

					while (oUserEnum.MoveNext())
					{
						User oNewUser = (User)oUserEnum.Current;
						AutoSynchUserProfile autoSynchUserProfile = new AutoSynchUserProfile(this, oNewUser);
						m_oUserHash.Put(oNewUser.UserID, autoSynchUserProfile);
					}
				}
			}
		}

		internal class AutoSynchUserProfile : IUserProfileInfo
		{
			private UserTable m_oUserTable;
			// Parent.  The user table instance.
			internal User m_oUserProfileInfo;

			internal AutoSynchUserProfile(UserTable oUserTable, User oUserProfileInfo)
			{
				m_oUserTable = oUserTable;
				m_oUserProfileInfo = oUserProfileInfo;
			}

			public virtual IUserProfileInfo GetUserProfileInfo()
			{
				return m_oUserProfileInfo;
			}

			/// <summary>
			/// Call this everytime a method is called on this object.
			/// This only makes the call if there was an updated file.  If there was
			/// an updated file, then a local member is updated.
			/// This effects the nested object, so that is "just works".
			/// </summary>
			private void UpdateIfNeeded()
			{
				try
				{
					var updatedProfile = m_oUserTable.GetProfileInfoForUser(m_oUserProfileInfo.UserID);
					if (updatedProfile != null)
					{
						lock (this)
						{
							m_oUserProfileInfo =
								(User) ((AutoSynchUserProfile) updatedProfile)
									.GetUserProfileInfo();
						}
					}
				}
				catch (DorvolinException)
				{
				}
				// Oh well, keep going with this configuration on error.
			}

			public virtual bool ValidateModule(string strModuleUniqueId)
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.ValidateModule(strModuleUniqueId);
			}

			public virtual bool ValidateBatchClass(int nBatchClassId)
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.ValidateBatchClass(nBatchClassId);
			}

			public virtual bool ValidatePassword(string strPassword)
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.ValidatePassword(strPassword);
			}

			public virtual int[] GetRights()
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.GetRights();
			}

			public virtual Hashtable GetBatchClasses()
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.GetBatchClasses();
			}

			public virtual Hashtable GetBatchClasses(bool bExcludeNonPublished, bool bExcludeDeleted)
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.GetBatchClasses(bExcludeNonPublished, bExcludeDeleted);
			}

			public virtual string[] GetModules()
			{
				UpdateIfNeeded();
				return m_oUserProfileInfo.GetModules();
			}

			public virtual string UserID
			{
				get
				{
					UpdateIfNeeded();
					return m_oUserProfileInfo.UserID;
				}
			}

			public virtual string UserName
			{
				get
				{
					UpdateIfNeeded();
					return m_oUserProfileInfo.UserName;
				}
			}

			public virtual string UserDescription
			{
				get
				{
					UpdateIfNeeded();
					return m_oUserProfileInfo.UserDescription;
				}
			}
		}
	}
}
