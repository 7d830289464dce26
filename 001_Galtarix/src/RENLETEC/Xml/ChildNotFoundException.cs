/*
 * Signals a missing child element; DataElement's Find methods throw it when the caller marks the
 * child as required.
 */
using System;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Xml 
{
    /// <summary>
    /// This exception may be thrown by DataElement.FindChildElementByName() when 
    /// the child is not found.
    /// </summary>
    [Serializable]
    [CLSCompliant(true)]
    public class ChildNotFoundException : DorvolinException
    {
        /// <summary>
        /// ChildWithIdentifiedAttrNotFound takes the next value, 114, and here only selects message
        /// text.
        /// </summary>
        public enum ErrorsENUM
        {
            /// ErrorMsg_ChildNotFound
            ChildNotFound = 113,
            
            /// ErrorMsg_ChildWithAttributeNotFound
            ChildWithIdentifiedAttrNotFound 
        }

        public ChildNotFoundException(object oSource, string strMissingChild) : 
            base(XmlRes.cm_strModuleID, oSource, (int)ErrorsENUM.ChildNotFound, 
            new XmlRes().GetString((int)ErrorsENUM.ChildNotFound), 
            DorvolinResourceManager.GetObjArray(strMissingChild)) {}

        /// <summary>
        /// This overload still reports the ChildNotFound code but loads the attribute message and
        /// passes the attribute as a second message argument.
        /// </summary>
        public ChildNotFoundException(object oSource, string strMissingChild, string strElementAttr) :
            base(XmlRes.cm_strModuleID, oSource, (int)ErrorsENUM.ChildNotFound, 
            new XmlRes().GetString((int)ErrorsENUM.ChildWithIdentifiedAttrNotFound), 
            DorvolinResourceManager.GetObjArray(strMissingChild, strElementAttr)) {}
    }
}
