using System;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.RENLETEC.Login.Server.Profiles 
{
    /// <summary>
    /// Enum for the different rights that are available.  Each right will
    /// correspond to an entry in a user profile's RightArray - accessed by 
    /// index.
    /// </summary>
    [CLSCompliant(true)]
    public enum RightIDsENUM
    {
        AdminRight = 1,
        UtilityRight = 2,
        ProfilesRight = 3,
        BatchEditRight = 4,
        TrackingRight = 5 
    }

    public struct XmlConstants
    {
        // Right Table Types element names
        public const string c_strRightTableTypes = "RightTableTypes";
        public const string c_strRightTableType = "RightTableType";
        public const string c_strTableName = "Table_Name";

        // Relationships element names
        public const string c_strRelationships = "Relationships";
        public const string c_strRelationship = "Relationship";
        public const string c_strProfilePrimaryKey = "ProfilePrimaryKey";
        public const string c_strRightTablePrimaryKey = "RightTablePrimaryKey";
        
        // The default element
        public const string c_strKGlobal = "KGlobal";

        // User Profile element names
        public const string c_strEnableUserProfiles = "EnableUserProfiles";
        public const string c_strUsers = "Users";
        public const string c_strUser = "User";
        public const string c_strUserID = "UserID";
        public const string c_strName = "Name";
        public const string c_strDescription = "Description";
        public const string c_strUserPwd = "Pwd";
        public const string c_strUniqueID = "UniqueID";
        public const string c_strProcessID = "ProcessID";
        public const string c_strProcesses = "Processes";
        public const string c_strProcess = "Process";
        public const string c_strRights = "Rights";
        public const string c_strMemberUsers = "MemberUsers";
        public const string c_strMemberUser = "MemberUser";
        public const string c_strUserProfilePrimaryKey = "UserProfilePrimaryKey";
        public const string c_strGroupProfilePrimaryKey = "GroupProfilePrimaryKey";
        public const string c_strDeleted = "Deleted";
        public const string c_strLastPublished = "LastPublished";
        public const string c_strBatchClassIDs = "BatchClassIDs";
        public const string c_strBatchClassID = "BatchClassID";
        public const string c_strBatchDefID = "BatchDefID";
    }

    /// <summary>
    /// This interface defines the necessary methods that make up a batch
    /// cat: a structured collection of the users that have access, 
    /// their rights, associated scan info, machine locales, etc.  The batch
    /// cat also contains logic pertaining to searching/sorting that structured
    /// data, login/logout, password update, etc.
    /// </summary>
    [CLSCompliant(true)]
    public interface IBatchCat
    {
        DataElement GetUPRElement(DateTime dtmLastUpdated, ref DateTime dtmCurrent);
        string ChangePassword(string strUserId, string strCurrentPassword, 
                                           string strNewPassword, string strLocale);
        bool IsPasswordChangeSupported();
        int GetUniqueSessionId();
    }

    [CLSCompliant(true)]
    public interface IBatchClassPermissions
    {
        int[] GetScanBatchClasses(DataElement delBatchCat, string strUserId, string strPassword);
    }
}
