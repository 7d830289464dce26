#if NETSCRIPTING
namespace Galtarix.AscentCapture.NetScripting
#else
namespace Galtarix.AscentCapture.Scripting
#endif
{
    /// <summary>
    /// The calling application of a script: validation (Forlux) or verification.
    /// </summary>
    public enum ApplicationEnum
    {
        Forlux,
        Verification
    }

    /// <summary>
    /// What the document, folder and field scripts share: the calling application, the user and the
    /// locale. The script host hands them to the (bool, string, string) constructor of a script, or
    /// writes these fields by their names when the script has only a parameterless one.
    /// </summary>
    public abstract class ScriptBase
    {
        protected ApplicationEnum m_eApplication;
        protected string m_strUserID;
        protected string m_strLocaleName;

        protected ScriptBase()
        {
        }

        protected ScriptBase(bool bIsValidation, string strUserID, string strLocaleName)
        {
            m_eApplication = bIsValidation ? ApplicationEnum.Forlux : ApplicationEnum.Verification;
            m_strUserID = strUserID;
            m_strLocaleName = strLocaleName;
        }
    }
}
