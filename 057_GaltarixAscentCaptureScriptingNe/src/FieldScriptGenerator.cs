using System;
using System.CodeDom.Compiler;
using System.CodeDom;
using System.Text;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
	/// <summary>
	/// Field script code generation class
	/// </summary>
	internal sealed class FieldScriptGenerator : ScriptGeneratorBase
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public FieldScriptGenerator()
			: base()
		{
		}

		/// <summary>
		/// Constructor
		/// </summary>
		/// <param name="eScriptLanguage">Script's language</param>
        public FieldScriptGenerator( ScriptLanguageEnum eScriptLanguage )
			: base( eScriptLanguage )
		{
		}

		/// <summary>
		/// Generates the field script project
		/// </summary>
		/// <param name="oFieldType">Field type being updated</param>
		/// <param name="nScriptID">Script identifier</param>
        public void Generate( Galtarix.Capture.AdminModule.InteropServices.IFieldType oFieldType, int nScriptID )
		{
			// Eight lowercase hex digits, e.g. 255 gives "000000ff"; the same string keys both
			// project creation and saving.
			string strScriptIDHex = nScriptID.ToString( "x8" );
			// The field name becomes both the class and namespace name, so characters invalid in
			// an identifier are replaced first.
			string strScriptClassName = ReplaceNonAlphanumericCharacters( oFieldType.Name );

			// Create project, solution files and directory
			CreateScriptProject( 
				strScriptIDHex, 
				strScriptClassName, 
				strScriptClassName, 
				"Index.exe" );

            System.CodeDom.CodeCompileUnit oCompileUnit = new System.CodeDom.CodeCompileUnit();

			// Generate the namespace containing the Galtarix Capture namespace declaration and script namespace declaration
            System.CodeDom.CodeNamespace oGaltarixCaptureNamespace = new System.CodeDom.CodeNamespace();
			// Generate the FieldScript namespace containing the FieldScript class declaration
            System.CodeDom.CodeNamespace oFieldScriptNamespace = new System.CodeDom.CodeNamespace( strScriptClassName );
			AddCommonImports( ref oGaltarixCaptureNamespace );

			CodeTypeDeclaration oClass = new CodeTypeDeclaration( strScriptClassName );
			string strBaseClassName = "FieldScript";

			// Name mangling is used if the script name matches the base class name
			if ( string.Compare( strScriptClassName, strBaseClassName, true ) == 0 )
				strBaseClassName = GetScriptNamespace( oGaltarixCaptureNamespace ) + '.' + strBaseClassName;

			oClass.BaseTypes.Add( strBaseClassName );   // Set base class
			oFieldScriptNamespace.Types.Add( oClass );

			GenerateConstructor( strScriptClassName, ref oClass);

			// The namespace with the common imports is added before the script namespace so the
			// imports come first in the generated file.
			oCompileUnit.Namespaces.Add( oGaltarixCaptureNamespace );
			oCompileUnit.Namespaces.Add( oFieldScriptNamespace );

			SaveScript(
				strScriptIDHex,
                strScriptClassName,
                strScriptClassName,
				oCompileUnit );
		}

		/// <summary>
		/// Generates the script constructor
		/// </summary>
		/// <param name="strClassName">Class name</param>
		/// <param name="oClass">Class declaration</param>
        private void GenerateConstructor( string strClassName, ref System.CodeDom.CodeTypeDeclaration oClass)
		{
			StringBuilder oConstructor = new StringBuilder();
			oConstructor.Append( "\t\t" );

			// Only Visual Basic and C# are handled; for any other language the snippet holds just
			// the leading tabs and the class gets no constructor.
			switch ( ScriptLanguage )
			{
				case ScriptLanguageEnum.VisualBasic:
					oConstructor.Append( "Sub New(ByVal bIsValidation As Boolean, ByVal strUserID As String, ByVal strLocaleName As String)" );
					oConstructor.AppendLine();
					oConstructor.Append( "\t\t" );
					oConstructor.Append( "MyBase.New(bIsValidation, strUserID, strLocaleName)" );
					oConstructor.AppendLine();
					oConstructor.Append( "\t\t" );
					oConstructor.Append( "End Sub" );
					break;
				case ScriptLanguageEnum.CSharp:
					// C# constructors carry the class name, unlike Visual Basic's Sub New, so only
					// this branch needs it.
					oConstructor.AppendFormat("public {0}(bool bIsValidation, string strUserID, string strLocaleName)", strClassName);
					oConstructor.AppendLine();
					oConstructor.Append("\t\t");
					oConstructor.Append(": base(bIsValidation, strUserID, strLocaleName)");
					oConstructor.AppendLine();
					oConstructor.Append("\t\t");
					oConstructor.Append("{}");
					break;
			}
			
            // A raw snippet is used because CodeDom cannot express a constructor chaining to a
            // base constructor in a language-neutral way here; the text is emitted verbatim, so it
            // must match the chosen language.
            System.CodeDom.CodeSnippetTypeMember oConstructorSnippet = new System.CodeDom.CodeSnippetTypeMember( oConstructor.ToString() );
			oClass.Members.Add( oConstructorSnippet );
		}
	}
}
