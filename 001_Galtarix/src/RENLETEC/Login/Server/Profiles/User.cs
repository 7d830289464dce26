using System.Collections;

namespace Galtarix.RENLETEC.Login.Server.Profiles
{
	internal class User : IUserProfileInfo
	{
		private string m_strPassword;
		private string m_strUserID;
		private string m_strUserName;
		private string m_strUserDescription;
		private string[] m_strModuleUniqueIDArray;
		// An array of the right's process's UniqueID.
		private Hashtable m_oBatchClassDataelementHash;
		// Key's on BatchClassID int.
		private int[] m_oRightIDArray;

		public User(string strPassword, string strUserID, string strUserName, string strUserDescription, System.Collections.ArrayList oModuleUniqueIDArrayList, System.Collections.ArrayList oBatchClassDataelementArrayList, System.Collections.ArrayList oRightIDArrayList)
		{
			m_strPassword = strPassword;
			m_strUserID = strUserID;
			m_strUserName = strUserName;
			m_strUserDescription = strUserDescription;
			
			// Convert Arraylist to array because it is faster.
			m_strModuleUniqueIDArray = new string[oModuleUniqueIDArrayList.Count];
			
			for (int i = 0; i < m_strModuleUniqueIDArray.Length; i++)
			{
				m_strModuleUniqueIDArray[i] = (string) oModuleUniqueIDArrayList[i];
			}
			
			// Convert Arraylist to Hashtable because it is easier to work with.
			// This hash is keyed on batch class ID
			m_oBatchClassDataelementHash = new Hashtable(oBatchClassDataelementArrayList.Count);
			
			for (int i = 0; i < oBatchClassDataelementArrayList.Count; i++)
			{
				Galtarix.RENLETEC.Xml.DataElement oDataelement = (Galtarix.RENLETEC.Xml.DataElement) oBatchClassDataelementArrayList[i];
				int nKey = oDataelement.GetIntAttribute("BatchDefID");
				m_oBatchClassDataelementHash[nKey] = oDataelement;
			}
			
			// Convert Arraylist to array.
			m_oRightIDArray = new int[oRightIDArrayList.Count];
			for (int i = 0; i < oRightIDArrayList.Count; i++)
			{
				m_oRightIDArray[i] = (int) oRightIDArrayList[i];
			}
		}

		public virtual bool ValidatePassword(string strPassword)
		{
			AscentEncryption oAscentEncryption = new AscentEncryption();
			
			return oAscentEncryption.EncryptStringAscii(strPassword).Equals(m_strPassword);
		}

		public virtual bool ValidateModule(string strModuleUniqueId)
		{
			// Tests to see if the user has permission to run the module.
			int nArrayLength = m_strModuleUniqueIDArray.Length;
			
			for (int i = 0; i < nArrayLength; i++)
			{
				if (strModuleUniqueId.ToUpper().Equals(m_strModuleUniqueIDArray[i].ToUpper()))
				{
					return true;
				}
			}
			
			return false;
		}

		public virtual bool ValidateBatchClass(int nBatchClassId)
		{
			return m_oBatchClassDataelementHash[nBatchClassId] != null;
		}

		public virtual int[] GetRights()
		{
			return m_oRightIDArray;
		}

		public virtual Hashtable GetBatchClasses()
		{
			return GetBatchClasses(true, true);
		}

		/// <summary>
		/// The any value can be true if you want to use the default behavior, else false.
		/// (I.e. ignore unpublished and deleted batch classes)
		/// </summary>
		public virtual Hashtable GetBatchClasses(bool bExcludeNonPublished, bool bExcludeDeleted)
		{
			// The returned Hashtable is a Hashtable of batch class ID's for the User,
			// taking into account the exclude parameters.
			Hashtable batchClasses = new Hashtable(10);
			
			var itBatchClasses = m_oBatchClassDataelementHash.Values.GetEnumerator();

			while (itBatchClasses.MoveNext())
			{
				Galtarix.RENLETEC.Xml.DataElement batchClassDataElement = (Galtarix.RENLETEC.Xml.DataElement) itBatchClasses.Current;

				int batchClassID = batchClassDataElement.GetIntAttribute("BatchDefID");

				if (!batchClassDataElement.GetBooleanAttribute("Deleted") || !bExcludeDeleted)
				{
					if ((batchClassDataElement.GetStringAttribute("LastPublished").Length > 0) || (!bExcludeNonPublished))
					{
						batchClasses[batchClassID] = batchClassID;
					}
				}
			}
			
			return batchClasses;
		}

		public virtual string[] GetModules()
		{
			return m_strModuleUniqueIDArray;
		}

		public virtual string UserID => m_strUserID;

        public virtual string UserName => m_strUserName;

        public virtual string UserDescription => m_strUserDescription;
    }
}
