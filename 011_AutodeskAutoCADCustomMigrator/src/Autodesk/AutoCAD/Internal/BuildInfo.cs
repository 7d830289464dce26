/*
 * Holds one constant naming a DLL file used by this program.
 */
using System.Windows.Forms;
using Microsoft.Win32;
using System.Security;

namespace Autodesk.AutoCAD.Internal
{
    static class BuildInfo
    {
        public const string DllName_AcDb = "acdb25.dll";
    }
}
