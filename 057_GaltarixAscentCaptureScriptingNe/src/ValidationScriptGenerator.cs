/*
 * Generates validation script projects for document and folder classes. Both public overloads
 * fetch the class's index fields and pass them to InternalGenerate with the matching base class.
 * They dispose the IndexFields object when that call returns. InternalGenerate sanitises the
 * names, creates the project and builds a CodeDom class, then saves it. The class carries a
 * SuppressFieldEventsOnDocClose(false) attribute, one FieldScript member per index field and a
 * pass-through constructor. Members and constructor are raw text snippets written in VB or C#
 * according to ScriptLanguage.
 */
using System;
using System.Text;
using System.Security;
using System.CodeDom;
using System.CodeDom.Compiler;

using Galtarix.AscentCapture.Scripting;
using Galtarix.RENLETEC.Configuration;
using Galtarix.Capture.AdminModule.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal sealed class ValidationScriptGenerator : ScriptGeneratorBase
    {
        public ValidationScriptGenerator()
        {
        }

        public ValidationScriptGenerator(ScriptLanguageEnum eScriptLanguage) : base(eScriptLanguage)
        {
        }

		/// <summary>
		/// OriginalName becomes the generated class and namespace name and strScriptName the script
		/// name; InternalGenerate sanitises both.
		/// </summary>
		public void Generate(IDocumentClass oDocumentClass,  string OriginalName, string strScriptName, int nScriptID)
		{
            // The using block disposes the index fields after InternalGenerate returns, including
            // when it throws.
            using (IndexFields oIndexFields = (IndexFields) oDocumentClass.IndexFields)
            {
                InternalGenerate(OriginalName, strScriptName,
                    "DocumentValidationScript", oIndexFields, nScriptID);
            }
        }

        public void Generate(IFolderClass oFolderClass, string OriginalName, string strScriptName, int nScriptID)
        {
            using (IndexFields oIndexFields = (IndexFields) oFolderClass.IndexFields)
            {
                 InternalGenerate(  OriginalName,strScriptName,
                    "FolderValidationScript", oIndexFields, nScriptID);
            }
        }

        private void InternalGenerate(string strClassName, string strScriptName,
                                      string strBaseClass, IIndexFields oIndexFields, int nScriptID)
        {
            // Eight lowercase hex digits; for example, id 255 gives "000000ff".
            string strScriptID = nScriptID.ToString("x8");
            strScriptName = ReplaceNonAlphanumericCharacters(strScriptName);
            strClassName = ReplaceNonAlphanumericCharacters(strClassName);

            CreateScriptProject(strScriptID, strScriptName, strClassName, "Index.exe");

            CodeCompileUnit oCompileUnit = new CodeCompileUnit();
            CodeNamespace oDefaultNamespace = new CodeNamespace();
            CodeNamespace oScriptNamespace = new CodeNamespace(strClassName);
            AddCommonImports(ref oDefaultNamespace);

			CodeTypeDeclaration oClass = new CodeTypeDeclaration(strClassName);
			var strBaseType = strBaseClass;

            // Case-insensitive clash check: a class named documentvalidationscript would otherwise
            // name itself as its base, so the base is qualified with the script namespace.
            if (string.Compare(strClassName, strBaseType, true) == 0)
            {
                strBaseType = GetScriptNamespace(oDefaultNamespace) + "." + strBaseType;
            }
			oClass.BaseTypes.Add(strBaseType);

            // Adds the attribute with a single false argument, rendered as
            // [SuppressFieldEventsOnDocClose(false)] in C#.
            var oArgument = new CodeAttributeArgument(new CodePrimitiveExpression(false));
            var oAttribute = new CodeAttributeDeclaration("SuppressFieldEventsOnDocClose", oArgument);
            oClass.CustomAttributes.Add(oAttribute);

            // Field members are added before the constructor, so they appear first in the
            // generated class.
            GenerateFields(oIndexFields, ref oClass);
            GenerateConstructor(strClassName, ref oClass);

            oScriptNamespace.Types.Add(oClass);
            oCompileUnit.Namespaces.Add(oDefaultNamespace);
            oCompileUnit.Namespaces.Add(oScriptNamespace);

            SaveScript(strScriptID, strScriptName, strClassName, oCompileUnit);
		}

		private void GenerateFields(IIndexFields oFields, ref CodeTypeDeclaration oClass)
		{
		    foreach (IndexField oField in oFields)
		    {
                // The member name is sanitised and gets a leading underscore when StartWithNumber
                // reports a leading digit. For example, a sanitised "2ndTotal" becomes
                // "_2ndTotal".
                var strName = ReplaceNonAlphanumericCharacters(oField.Name);
                if (StartWithNumber(strName))
                {
                    strName = "_" + strName;
                }

                StringBuilder sb = new StringBuilder();
                sb.Append("\t\t");
                // A ScriptLanguage that matches neither case leaves only the two tabs, so a
                // whitespace-only member is added.
                switch (ScriptLanguage)
                {
                    case ScriptLanguageEnum.VB:
                        sb.Append("<");
                        sb.Append("IndexFieldVariableAttribute");
                        sb.Append("(\"");
                        // The attribute carries the raw field name, while the member declaration
                        // uses the sanitised name.
                        sb.Append(oField.Name);
                        // The trailing " _" is VB's line continuation, which attaches the
                        // attribute to the Dim on the next line.
                        sb.AppendLine("\")> _");
                        sb.Append("\t\t");
                        sb.AppendFormat("Dim WithEvents {0} As FieldScript", strName);
                        break;

                    case ScriptLanguageEnum.CSharp:
                        sb.Append("[");
                        sb.Append("IndexFieldVariableAttribute");
                        sb.Append("(\"");
                        sb.Append(oField.Name);
                        sb.AppendLine("\")] ");
                        sb.Append("\t\t");
                        sb.AppendFormat("FieldScript {0};", strName);
                        break;
                }

                CodeSnippetTypeMember oSnippet = new CodeSnippetTypeMember(sb.ToString());
                oClass.Members.Add(oSnippet);
		    }
		}

		/// <summary>
		/// Emits a constructor that takes a bool and two strings and forwards them unchanged to the
		/// base constructor. C# names it after strClassName, and VB uses Sub New; any other
		/// language leaves a whitespace-only member.
		/// </summary>
		private void GenerateConstructor(string strClassName, ref CodeTypeDeclaration oClass)
		{
			StringBuilder sb = new StringBuilder();
            sb.Append("\t\t");
            switch (ScriptLanguage)
            {
                case ScriptLanguageEnum.VB:
                    sb.Append("Sub New(ByVal bIsValidation As Boolean, ByVal strUserID As String, ByVal strLocaleName As String)");
                    sb.AppendLine();
                    sb.Append("\t\t");
                    sb.Append("MyBase.New(bIsValidation, strUserID, strLocaleName)");
                    sb.AppendLine();
                    sb.Append("\t\t");
                    sb.Append("End Sub");
                    break;

                case ScriptLanguageEnum.CSharp:
                    sb.AppendFormat("public {0}(bool bIsValidation, string strUserID, string strLocaleName)", strClassName);
                    sb.AppendLine();
                    sb.Append("\t\t");
                    sb.Append(": base(bIsValidation, strUserID, strLocaleName)");
                    sb.AppendLine();
                    sb.Append("\t\t");
                    sb.Append("{}");
                    break;
            }

            CodeSnippetTypeMember oSnippet = new CodeSnippetTypeMember(sb.ToString());
            oClass.Members.Add(oSnippet);
        }
	}
}
