using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>
    /// The language of a generated script project; VisualBasic is another name of VB.
    /// </summary>
    [ComVisible(true)]
    public enum ScriptLanguageEnum
    {
        VB = 0,
        VisualBasic = VB,
        CSharp = 1
    }
}
