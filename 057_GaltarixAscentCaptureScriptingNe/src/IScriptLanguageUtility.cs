/*
 * Per-language contract for script generation: builds the CodeDom provider, adds standard imports
 * to a namespace, names the project template and supplies the import keyword.
 */
using System.CodeDom;
using System.CodeDom.Compiler;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal interface IScriptLanguageUtility
    {
        CodeDomProvider CreateCodeProvider();
        void AddCommonImports(ref CodeNamespace oNamespace);
        string GetTemplateName();

        string ImportKeyword
        {
            get;
        }
    }
}
