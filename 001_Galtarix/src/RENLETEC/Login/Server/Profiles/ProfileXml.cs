/*
 * Loads the user-profile catalog from the batch catalog and turns it into User objects with
 * resolved rights. GetNewFile must succeed first: it swaps in the new catalog and rebuilds three
 * hashes that map a profile key to module unique IDs, batch class elements and right IDs.
 * GetUsersEnumerator then builds each User from the user's own profile key plus its group keys,
 * merging those keys' rights without duplicates. AreProfilesEnabled and every lookup read
 * m_oCatalog, so they need a catalog loaded by a successful GetNewFile.
 */
using System.Collections;
using System.Collections.Generic;
using Galtarix.RENLETEC.Log;

namespace Galtarix.RENLETEC.Login.Server.Profiles
{
	internal class ProfileXml
	{
		/// <summary>
		/// Root of the loaded catalog; it is replaced only when GetNewFile receives a non-null
		/// element.
		/// </summary>
		private Galtarix.RENLETEC.Xml.DataElement m_oCatalog;
		// In the *UPR file.

		private IBatchCat m_oBatchCat;

		/// <summary>
		/// Each of these hashes is cleared and refilled on every successful GetNewFile; a profile
		/// with no right of a kind has no entry in that hash.
		/// </summary>
		private Hashtable m_oBatchClassDataelementHash = new Hashtable();

		// hash <int, ArrayList<DataElement>>

		private Hashtable m_oModuleUniqueIdHash = new Hashtable();

		// hash <int, ArrayList<String>>

		private Hashtable m_oRightIdHash = new Hashtable();

		// hash <int, ArrayList<Integer>>

		internal ProfileXml(IBatchCat oBatchCat)
		{
			m_oBatchCat = oBatchCat;
		}

		public virtual bool GetNewFile(ref System.DateTime dtmLastUpdated)
		{
			using(new KdbLog())
			{
				// Filled by GetUPRElement and copied to the caller only at the end, so an
				// exception part-way through leaves the caller's timestamp unchanged.
				System.DateTime dtmTempLastUpdated = System.DateTime.Now;
				Galtarix.RENLETEC.Xml.DataElement oNewCatalog = m_oBatchCat.GetUPRElement(dtmLastUpdated, ref dtmTempLastUpdated);
				
				// A null element means there is nothing newer, so the old catalog and hashes stay
				// in use.
				if (oNewCatalog == null)
				{
					return false;
				}
				
				m_oCatalog = oNewCatalog;
				// Clearing is needed because AddRightToHash appends; without it rights from the
				// previous catalog would mix in.
				m_oModuleUniqueIdHash.Clear();
				m_oBatchClassDataelementHash.Clear();
				m_oRightIdHash.Clear();
				
				// The right-type numbers are read from the catalog by table name rather than
				// fixed; each lookup throws ServerXmlException if the name is absent.
				int batchClass = GetRightType("BatchDefID");
				int process = GetRightType("Process");
				int rights = GetRightType("Rights");
				
				Hashtable oBatchClassDataelements = null;
				System.Collections.IEnumerator oRelationshipEnum = null;
				
				try
				{
					oRelationshipEnum = m_oCatalog.FindChildElementByName("Relationships", true).FindChildElementsByName("Relationship", true);
					oBatchClassDataelements = GetBatchClasses();
				}
				catch (Galtarix.RENLETEC.Xml.ChildNotFoundException e)
				{
					throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, e);
				}
				
				int nProfilePrimaryKey = 0;
				int nRightTablePrimaryKey = 0;
				int nRightTableType = 0;
				
				Galtarix.RENLETEC.Xml.DataElement oRelationship = null;
				Galtarix.RENLETEC.Xml.DataElement oBatchClassDataelement;
				
				// Each Relationship links one profile key to one row of a right table, and its
				// type picks the hash. For example, a process-type row with RightTablePrimaryKey 5
				// stores the UniqueID of the Process whose ProcessID is 5. Rows of any other type
				// are ignored.
				while (oRelationshipEnum.MoveNext())
				{
					oRelationship = (Galtarix.RENLETEC.Xml.DataElement) oRelationshipEnum.Current;
					nProfilePrimaryKey = oRelationship.GetIntAttribute("ProfilePrimaryKey");
					nRightTablePrimaryKey = oRelationship.GetIntAttribute("RightTablePrimaryKey");
					nRightTableType = oRelationship.GetIntAttribute("RightTableType");
					
					if (nRightTableType == process)
					{
						AddRightToHash(m_oModuleUniqueIdHash, nProfilePrimaryKey, GetModuleUniqueId(nRightTablePrimaryKey));
					}
					else if (nRightTableType == batchClass)
					{
						// The Hashtable indexer gives null for an unknown key, so a batch class
						// relationship with no matching BatchClassID element is skipped.
						oBatchClassDataelement = (Galtarix.RENLETEC.Xml.DataElement) oBatchClassDataelements[nRightTablePrimaryKey];
						if (oBatchClassDataelement != null)
						{
							AddRightToHash(m_oBatchClassDataelementHash, nProfilePrimaryKey, oBatchClassDataelement);
						}
					}
					else if (nRightTableType == rights)
					{
						AddRightToHash(m_oRightIdHash, nProfilePrimaryKey, nRightTablePrimaryKey);
					}
				}
				
				dtmLastUpdated = dtmTempLastUpdated;
				return true;
			}
		}

		public virtual bool AreProfilesEnabled()
		{
			Galtarix.RENLETEC.Xml.DataElement oKGlobal = null;
			
			try
			{
				oKGlobal = m_oCatalog.FindChildElementByName("KGlobal", true);
			}
			catch (Galtarix.RENLETEC.Xml.ChildNotFoundException e)
			{
				throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, e);
			}
			
			// A missing KGlobal is reported as ServerXmlException rather than
			// ChildNotFoundException.
			return oKGlobal.GetBooleanAttribute("EnableUserProfiles");
		}

		public virtual System.Collections.IEnumerator GetUsersEnumerator()
		{
			try
			{
				// All users are built into a list before returning, so catalog errors surface
				// during this call rather than while the caller iterates.
				System.Collections.IEnumerator oUserEnum = m_oCatalog.FindChildElementByName("Users", true).FindChildElementsByName("User", true);
				
				System.Collections.IList olUserInfo = new ArrayList();
				
				while (oUserEnum.MoveNext())
				{
					olUserInfo.Add(GetUser((Galtarix.RENLETEC.Xml.DataElement) oUserEnum.Current));
				}
				
				return olUserInfo.GetEnumerator();
			}
			catch (Galtarix.RENLETEC.Xml.ChildNotFoundException e)
			{
				throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, e);
			}
		}

		private User GetUser(Galtarix.RENLETEC.Xml.DataElement oUserElement)
		{
			var oalProfPrimKeys = GetProfPrimKeys(oUserElement);
			// The password stays in its stored encrypted form after char-code conversion;
			// User.ValidatePassword compares against it.
			string strEncryptedPassword = AscentEncryption.CharCodesToString(oUserElement.GetStringAttribute("Pwd"));
			return new User(strEncryptedPassword, oUserElement.GetStringAttribute("UserID"), oUserElement.GetStringAttribute("Name"), oUserElement.GetStringAttribute("Description"), GetRightsArrayList(m_oModuleUniqueIdHash, oalProfPrimKeys), GetRightsArrayList(m_oBatchClassDataelementHash, oalProfPrimKeys), GetRightsArrayList(m_oRightIdHash, oalProfPrimKeys));
		}

		private int GetRightType(string strRightTableName)
		{
			System.Collections.IEnumerator oRightTableTypeEnum = null;
			
			try
			{
				oRightTableTypeEnum = m_oCatalog.FindChildElementByName("RightTableTypes", true).FindChildElementsByName("RightTableType", true);
			}
			catch (Galtarix.RENLETEC.Xml.ChildNotFoundException e)
			{
				throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, e);
			}
			
			Galtarix.RENLETEC.Xml.DataElement oRightTableType = null;
			string strCurrentRightTableName = "";
			
			while (oRightTableTypeEnum.MoveNext())
			{
				oRightTableType = (Galtarix.RENLETEC.Xml.DataElement) oRightTableTypeEnum.Current;
				strCurrentRightTableName = oRightTableType.GetStringAttribute("Table_Name");
				
				// Table names match case-insensitively, and the first match wins.
				if (strCurrentRightTableName.ToUpper().Equals(strRightTableName.ToUpper()))
				{
					return oRightTableType.GetIntAttribute("RightTableType");
				}
			}
			
			throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, new Galtarix.RENLETEC.Xml.ChildNotFoundException("RightTableTypes", strRightTableName));
		}

		private string GetModuleUniqueId(int nProcessId)
		{
			System.Collections.IEnumerator oProcessEnum = null;
			
			try
			{
				// This is a linear scan of all processes, repeated for every process relationship.
				oProcessEnum = m_oCatalog.FindChildElementByName("Processes", true).FindChildElementsByName("Process", true);
			}
			catch (Galtarix.RENLETEC.Xml.ChildNotFoundException e)
			{
				throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, e);
			}
			
			Galtarix.RENLETEC.Xml.DataElement oProcess = null;
			
			while (oProcessEnum.MoveNext())
			{
				oProcess = (Galtarix.RENLETEC.Xml.DataElement) oProcessEnum.Current;
				if (nProcessId == oProcess.GetIntAttribute("ProcessID"))
				{
					return oProcess.GetStringAttribute("UniqueID");
				}
			}
			
			throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, new Galtarix.RENLETEC.Xml.ChildNotFoundException("Process", nProcessId.ToString()));
		}

		private void AddRightToHash(Hashtable oHash, int nProfilePrimaryKey, object oRightID)
		{
			// The list is created on the first right for a profile key. Duplicates within one
			// profile are kept here and removed later by GetRightsArrayList.
			var oRightList = (ArrayList) oHash[nProfilePrimaryKey];
			
			if (oRightList == null)
			{
				oRightList = new ArrayList();
				oHash[nProfilePrimaryKey] = oRightList;
			}
			
			oRightList.Add(oRightID);
		}

		private ArrayList GetProfPrimKeys(Galtarix.RENLETEC.Xml.DataElement oUserElement)
		{
			ArrayList oProfKeyList = new ArrayList();
			
			// The user's own profile key goes first, then every group key whose MemberUser row
			// names it. For example, with own key 7 and rows 7→20, 8→20 and 7→21, the result is
			// [7, 20, 21].
			int nOwnProfPrimKey = oUserElement.GetIntAttribute("ProfilePrimaryKey");
			oProfKeyList.Add(nOwnProfPrimKey);
			
			System.Collections.IEnumerator oMemberUserEnum = null;
			
			try
			{
				oMemberUserEnum = m_oCatalog.FindChildElementByName("MemberUsers", true).FindChildElementsByName("MemberUser", true);
			}
			catch (Galtarix.RENLETEC.Xml.ChildNotFoundException e)
			{
				throw new Galtarix.RENLETEC.Xml.ServerXmlException(this, e);
			}
			
			Galtarix.RENLETEC.Xml.DataElement oMemberUser = null;
			
			while (oMemberUserEnum.MoveNext())
			{
				oMemberUser = (Galtarix.RENLETEC.Xml.DataElement) oMemberUserEnum.Current;
				if (oMemberUser.GetIntAttribute("UserProfilePrimaryKey") == nOwnProfPrimKey)
				{
					oProfKeyList.Add(oMemberUser.GetIntAttribute("GroupProfilePrimaryKey"));
				}
			}
			
			return oProfKeyList;
		}

		/// <summary>
		/// For a hash of rights (String modules unique ID or Integer right ID),
		/// and a ArrayList of primery keys to UserProfile tables,
		/// find all the rights that belong to this user.
		/// Return an ArrayList of the rights without duplicates.
		/// </summary>
		private ArrayList GetRightsArrayList(Hashtable oHash, ArrayList oalProfPrimKeys)
		{
			ArrayList oSingleUserRightsList = new ArrayList();
			
			ArrayList oRightsForProf = null;
			object oRight = null;
			for (int i = 0; i < oalProfPrimKeys.Count; i++)
			{
				oRightsForProf = (ArrayList) oHash[oalProfPrimKeys[i]];
				if (oRightsForProf != null)
				{
					for (int j = 0; j < oRightsForProf.Count; j++)
					{
						oRight = oRightsForProf[j];
						// ArrayList.Contains uses Equals, so boxed ints and strings compare by
						// value. Profile 7 with rights [1, 2] and group 20 with [2, 3] give [1, 2,
						// 3], in first-seen order.
						if (!oSingleUserRightsList.Contains(oRight))
						{
							oSingleUserRightsList.Add(oRight);
						}
					}
				}
			}
			
			return oSingleUserRightsList;
		}

		private Hashtable GetBatchClasses()
		{
			// A missing BatchClassIDs element is treated as an empty map instead of an error,
			// unlike the other catalog sections.
			Galtarix.RENLETEC.Xml.DataElement oBatchClassIDs = m_oCatalog.FindChildElementByName("BatchClassIDs");
			if (oBatchClassIDs != null)
			{
				System.Collections.IEnumerator oBatchClassIDEnum = oBatchClassIDs.FindChildElementsByName("BatchClassID");
				Hashtable oBatchClassHash = new Hashtable();
				
				Galtarix.RENLETEC.Xml.DataElement oBatchClassID = null;
				
				while (oBatchClassIDEnum.MoveNext())
				{
					oBatchClassID = (Galtarix.RENLETEC.Xml.DataElement) oBatchClassIDEnum.Current;
					// If two elements share a BatchDefID, the later one overwrites the earlier.
					oBatchClassHash[oBatchClassID.GetIntAttribute("BatchDefID")] = oBatchClassID;
				}
				
				return oBatchClassHash;
			}
			else
			{
				return new Hashtable();
			}
		}
	}
}
