using System;
using System.Collections;

namespace Galtarix.RENLETEC.Login.Server.Profiles {
    /// <summary>
    /// This interface contains some commonly used methods for looking up batch 
    /// classes and validating users.  The main motivation for this interface is 
    /// to hide the internal datastructures that the server would normally use to 
    /// work with this data from the client (hide things like AllUsers, 
    /// MemberIndices, etc.).
    /// </summary>
    [CLSCompliant(true)]
    public interface IUserProfileInfo 
    {
        string UserID { get;}
        string UserName { get;}
        string UserDescription { get;}
        bool ValidateModule(string strModuleUniqueId);
        bool ValidateBatchClass(int nBatchClassId);
        bool ValidatePassword(string strPassword);
        Hashtable GetBatchClasses(bool bExcludeNonPublished, bool bExcludeDeleted);
        Hashtable GetBatchClasses();
        int[] GetRights();
        string[] GetModules();
    }
}
