/*
 * Generates the script project and source for a recognition profile. The profile name, with
 * non-alphanumeric characters replaced, becomes both the namespace and the class name, and the
 * class derives from RecognitionScript. The steps run in order: create the project, build a
 * CodeDom unit holding an import-only default namespace and the script namespace, then save.
 */
using System.CodeDom;
using System.CodeDom.Compiler;

using Galtarix.AscentCapture.Scripting;
using Galtarix.Capture.AdminModule.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
	internal sealed class RecognitionScriptGenerator : ScriptGeneratorBase
	{
		public RecognitionScriptGenerator()
        {
        }

        public RecognitionScriptGenerator(ScriptLanguageEnum eScriptLanguage) : base(eScriptLanguage)
        {
        }

        public void Generate(IRecognitionProf oRecognitionProf, int nScriptID)
        {
            // Renders the id as eight lowercase hex digits; for example, 26 becomes "0000001a".
            var strScriptID = nScriptID.ToString("x8");
            var strScriptName = ReplaceNonAlphanumericCharacters(oRecognitionProf.Name);
            CreateScriptProject(strScriptID, strScriptName, strScriptName, "Fp.exe");

            CodeCompileUnit oCompileUnit = new CodeCompileUnit();
            CodeNamespace oDefaultNamespace = new CodeNamespace();
            CodeNamespace oScriptNamespace = new CodeNamespace(strScriptName);
            AddCommonImports(ref oDefaultNamespace);

			CodeTypeDeclaration oClass = new CodeTypeDeclaration(strScriptName);
			var strBaseType = "RecognitionScript";
            // When the class name equals the base type name, ignoring case, the base is qualified
            // with the script namespace so it does not resolve to the class itself.
            if (string.Compare(strBaseType, strScriptName, true) == 0)
            {
                strBaseType = GetScriptNamespace(oDefaultNamespace) + "." + strBaseType;
            }
			oClass.BaseTypes.Add(strBaseType);

            oScriptNamespace.Types.Add(oClass);
            oCompileUnit.Namespaces.Add(oDefaultNamespace);
            oCompileUnit.Namespaces.Add(oScriptNamespace);

            SaveScript(strScriptID, strScriptName, strScriptName, oCompileUnit);
		}
	}
}
