/*
 * Generates validation scripts for document classes, folder classes, recognition profiles and
 * field types, and is exposed to COM as NetScript.NetScriptGenerator. Each Generate method casts
 * the caller's admin application, looks up the named setup object in the matching collection and
 * passes it to a ValidationScriptGenerator, RecognitionScriptGenerator or FieldScriptGenerator.
 * Each generator is built with the language last set through ScriptLanguage, so that property has
 * to be set before any Generate call. The admin application and the looked-up object are both
 * disposed before the method returns, whether generation succeeds or throws.
 */
using System;
using System.Runtime.InteropServices;
using Galtarix.Capture.AdminModule.InteropServices;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>
    /// Class NetScriptGenerator defines functions to generate scripts.
    /// </summary>
    [ProgId("NetScript.NetScriptGenerator")]
    [Guid("F895633E-A09C-45b2-8849-CD3C75BE73EE")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComDefaultInterface(typeof(INetScriptGenerator))]
    [ComVisible(true)]
    public class NetScriptGenerator : INetScriptGenerator
    {
        /// <summary>
        /// Holds the default (zero) enum value until ScriptLanguage is set; each Generate method
        /// reads it once, when it constructs its generator.
        /// </summary>
        private ScriptLanguageEnum m_eScriptLanguage;

        #region INetScriptGenerator members

        /// <summary>
        /// This function generates document class validation scripts.
        /// </summary>
        public void GenerateDocumentScript(object oAdminApplication, string strDocumentClassName, string strOriginalName, string strScriptName, int nScriptID)
        {
            // Declared outside the try so that the finally block can dispose it. It stays null if
            // the cast or the lookup throws, and then the finally block skips it.
            IDocumentClass oDocumentClass = null;
            try
            {
                ValidationScriptGenerator objScriptGenerator = new ValidationScriptGenerator(m_eScriptLanguage);

                // If the argument is not an AdminApplication, this throws InvalidCastException
                // before anything has been looked up or disposed.
                AdminApplication objAdminApp = (AdminApplication)oAdminApplication;

                // Disposes the caller's admin application when the block exits, on success or on
                // exception, so the object passed in is disposed when this method returns.
                using (objAdminApp)
                {

                    oDocumentClass = objAdminApp.DocumentClasses[strDocumentClassName];
                    objScriptGenerator.Generate(oDocumentClass, strOriginalName, strScriptName, nScriptID);
                }
            }
            finally
            {
                if (null != oDocumentClass)
                {
                    // The empty using block only calls Dispose through the concrete DocumentClass
                    // cast. That cast throws if the collection returned some other implementation
                    // of IDocumentClass.
                    using ((DocumentClass)oDocumentClass)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// This function generates folder class validation scripts.
        /// </summary>
        public void GenerateFolderScript(object oAdminApplication, string strFolderClassName, string strOriginalName, string strScriptName, int nScriptID)
        {
            IFolderClass oFolderClass = null;
            try
            {
                // Works like GenerateDocumentScript, but the generator also receives the folder
                // class name, the original name and the script name.
                ValidationScriptGenerator objScriptGenerator = new ValidationScriptGenerator(m_eScriptLanguage);

                AdminApplication objAdminApp = (AdminApplication)oAdminApplication;
                using (objAdminApp)
                {
                    oFolderClass = objAdminApp.FolderClasses[strFolderClassName];
                    objScriptGenerator.Generate(oFolderClass, strOriginalName, strScriptName, nScriptID);
                }
            }
            finally
            {
                if (null != oFolderClass)
                {
                    // Disposes the looked-up folder class after the admin application's using
                    // block has already ended.
                    using ((FolderClass)oFolderClass)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// This function generates recognition profile validation scripts.
        /// </summary>
        public void GenerateRecognitionScript(object oAdminApplication, string strRecognitionProfileName, int nScriptID)
        {
            IRecognitionProf oRecognitionProfile = null;
            try
            {
                // Recognition and field scripts take only the looked-up object and the script ID,
                // with no names.
                RecognitionScriptGenerator objScriptGenerator = new RecognitionScriptGenerator(m_eScriptLanguage);

                AdminApplication objAdminApp = (AdminApplication)oAdminApplication;
                using (objAdminApp)
                {
                    oRecognitionProfile = objAdminApp.RecognitionProfs[strRecognitionProfileName];
                    objScriptGenerator.Generate(oRecognitionProfile, nScriptID);
                }
            }
            finally
            {
                if (null != oRecognitionProfile)
                {
                    // Disposes through a cast to the concrete RecognitionProf, so any other
                    // IRecognitionProf implementation throws InvalidCastException here.
                    using ((RecognitionProf)oRecognitionProfile)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// This function generates field type validation scripts.
        /// </summary>
        public void GenerateFieldScript(object oAdminApplication, string strFieldTypeName, int nScriptID)
        {
            IFieldType oFieldType = null;
            try
            {
                FieldScriptGenerator objScriptGenerator = new FieldScriptGenerator(m_eScriptLanguage);

                AdminApplication objAdminApp = (AdminApplication)oAdminApplication;
                using (objAdminApp)
                {
                    oFieldType = objAdminApp.FieldTypes[strFieldTypeName];
                    objScriptGenerator.Generate(oFieldType, nScriptID);
                }
            }
            finally
            {
                if (null != oFieldType)
                {
                    // As in the other methods, the empty block exists only to call FieldType's
                    // Dispose.
                    using ((FieldType)oFieldType)
                    {
                    }
                }
            }
        }

        /// <summary>
        /// The language setting shared by all four Generate methods; changing it affects only
        /// generators built after the change.
        /// </summary>
        public ScriptLanguageEnum ScriptLanguage
        {
            set
            {
                m_eScriptLanguage = value;
            }
            get
            {
                return m_eScriptLanguage;
            }
        }

        #endregion
    }
}
