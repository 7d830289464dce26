/*
 * COM-visible contract through which the administration module generates script projects for a
 * document class, folder class, recognition profile or field type from its admin application
 * object. ScriptLanguage is set first to pick VB or C#.
 */
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>
    /// The COM contract of NetScriptGenerator: the administration module makes script projects through it.
    /// </summary>
    [ComVisible(true)]
    public interface INetScriptGenerator
    {
        /// <summary>
        /// The example passes 255 and then lists its files under AdminDB\Scripts\000000ff, the ID
        /// in hex.
        /// </summary>
        void GenerateDocumentScript(object oAdminApplication, string strDocumentClassName, string strOriginalName, string strScriptName, int nScriptID);
        void GenerateFolderScript(object oAdminApplication, string strFolderClassName, string strOriginalName, string strScriptName, int nScriptID);
        void GenerateRecognitionScript(object oAdminApplication, string strRecognitionProfileName, int nScriptID);
        void GenerateFieldScript(object oAdminApplication, string strFieldTypeName, int nScriptID);
        ScriptLanguageEnum ScriptLanguage { get; set; }
    }
}
