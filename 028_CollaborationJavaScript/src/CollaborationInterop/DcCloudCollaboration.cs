/*
 * Reports whether the DCDOCSSUPPORT system variable has its lowest bit set. The variable is read
 * on first access only, and the answer is cached in a static field, so later changes to the
 * variable are not seen.
 */
using Autodesk.AutoCAD.Runtime;
namespace CollaborationInterop
{
    public static class DcCloudCollaboration
    {
        private static bool? m_bIsDcDocSupportEnabled = null;

        public static bool isDCDocSupportEnabled
        {
            get
            {
                if (!m_bIsDcDocSupportEnabled.HasValue)
                {

                    var varObj = SystemObjects.Variables["DCDOCSSUPPORT"];
                    var val = varObj.Value;
                    if (val == null)
                    {
                        m_bIsDcDocSupportEnabled = false;
                    }
                    else
                    {
                        short iVal = (short)val;
                        // Only bit 0 counts: a value of 3 gives 3 & 1 = 1, so true, while 2 gives
                        // false.
                        m_bIsDcDocSupportEnabled = (iVal & 0x1) == 0x1;
                    }

                }
                    
                return m_bIsDcDocSupportEnabled.Value;
            }
        }
      }
}
