/*
 * Holds a user's ID, name and description. The values are set only in the constructor and exposed
 * through virtual read-only properties that subclasses may override.
 */
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class ModuleUserInfo : IUserInfo
	{
		private string m_strId;
		private string m_strName;
		private string m_strDescription;
		
		public ModuleUserInfo(string strID, string strName, string strDescription)
		{
			m_strId = strID;
			m_strName = strName;
			m_strDescription = strDescription;
		}

		public virtual string UserId => m_strId;

        public virtual string UserName => m_strName;

        public virtual string UserDescription => m_strDescription;
    }
}
