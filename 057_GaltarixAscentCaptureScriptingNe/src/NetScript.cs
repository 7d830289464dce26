/*
 * Hosts compiled validation, field and recognition scripts for a COM caller. A Load method loads a
 * script assembly, takes the first exported class that derives from one of the script base types
 * of either the Scripting or the NetScripting family, and builds an instance of it. For document
 * and folder scripts it also wires each FieldScript member variable to its index field. Each
 * Trigger method then calls a non-public Raise... method on the matching base type through
 * reflection and copies results from the returned event arguments back into its ref parameters.
 * Field wrappers are cached under keys built from table, row and field name, and ReleaseCOMObjects
 * disposes them along with the script after the batch unload event or in Dispose. Most Trigger
 * methods return without effect while no script object is loaded.
 */
using System;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Collections;
using System.IO;
using System.Diagnostics;
using Microsoft.VisualBasic;
using Galtarix.RENLETEC.Interop;
using System.Reflection.Emit;
using Galtarix.RENLETEC.Configuration;
using System.Collections.Generic;
using Galtarix.Capture.CaptureModule.InteropServices;
using Galtarix.Capture.CaptureModule;
using System.Collections.Concurrent;
using System.Threading;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    /// <summary>

    /// Summary description for NetScripting.

    /// </summary>

    /// 

    [ComVisible(true)]
    [ComDefaultInterface(typeof(INetScript))]
    [Guid("8893823B-A17F-4549-A443-BFE56E818816")]
    [ProgId("NetScript.NetScript")]
    [ClassInterface(ClassInterfaceType.None)]
    public class NetScript : INetScript, IDisposable
    {
        #region Members

        /// <summary>

        /// The script object which is instantiated with its appropriate

        /// inherited AscentCapture.Scripting.DocumentValidationScript name

        /// </summary>


        protected Object m_oScriptObject;

        /// <summary>

        /// The script file name

        /// </summary>

        protected string m_stScriptAssembly;

        /// <summary>

        /// The Batch object

        /// </summary>

        private IBatchWrapper m_oBatch;

        /// <summary>

        /// The Document object

        /// </summary>

        private IDocumentWrapper m_oDocument;

        /// <summary>

        /// The Folder object

        /// </summary>

        private IFolderWrapper m_oFolder;

        /// <summary>

        /// The index field object

        /// </summary>

        private IFieldWrapper m_oIndexField;

        /// <summary>

        /// the index fields which was retrieved from <see cref="m_oIndexField"/> to avoid retrieving from obsolete content.

        /// </summary>
        ConcurrentDictionary<string, IFieldWrapper> m_oIndexFieldsCache = new ConcurrentDictionary<string, IFieldWrapper>();

        /// <summary>
        /// To be disposed later.
        /// </summary>
        List<IFieldWrapper> m_oIndexFieldsCacheToBeDisposedLater = new List<IFieldWrapper>();

        /// <summary>
        /// Shared by all instances: maps the hash code of a script assembly path string to whether
        /// that assembly exports a NetScripting script class. IsManagedScripting fills it, and
        /// ReleaseCOMObjects and Dispose remove the entry for the path this instance loaded, so the
        /// next check for that path loads the assembly again.
        /// </summary>
        static ConcurrentDictionary<int, bool> sm_ManagedScriptingTypeCache = new ConcurrentDictionary<int, bool>();

        /// <summary>

        /// Whether field events are suppressed when the document is closed

        /// </summary>

        private bool m_bSuppressFieldEventsOnDocClose;

        List<Object> m_oTableRows = new List<Object>();

        /// <summary>

        /// The constant value for a script error.

        /// </summary>

        private const int cm_nSeverityError = 1;



        /// <summary>

        /// The constant value for a script control error.

        /// </summary>

        private const int cm_nFacilityControl = 4;

        /// <summary>

        /// The active script kind

        /// </summary>

        private ValidationSriptKind m_eActiveScriptKind;

        /// <summary>

        /// The dictionary containing all custom assemblies set

        /// </summary>

        private Hashtable m_oAssemblies = new Hashtable();



        /// <summary>

        /// Map an index field name to the corresponding IndexFieldVariable object

        /// </summary>

        private Dictionary<string, object> m_oMap_IndexFieldName_VariableName = new Dictionary<string, object>();

        /// <summary>
        /// Result of ParseTableInfo: the parts of a field name that may carry a table and a row, as
        /// in Amount&lt;tab&gt;#Items&lt;tab&gt;#2.
        /// </summary>
        private class IndexFieldTableInfo
        {
            /// <summary>
            /// Bare index field name with any table and row suffix removed; FindIndexFieldVariable
            /// and the cache keys use it.
            /// </summary>
            public string FieldName;
            /// <summary>
            /// Empty for a field outside any table. GetIndexFieldObject and the cache keys then
            /// take the no-table path.
            /// </summary>
            public string TableName;
            /// <summary>
            /// Row index passed to the table's row collection; it is 1 when the name carries no
            /// table or an unparsable row.
            /// </summary>
            public long RowNumber;
        }

        /// <summary>
        /// Script return codes that RethrowExceptionWithPrefix turns into COM HRESULTs by taking
        /// the absolute value and adding the user-defined error base.
        /// </summary>
        private enum ScriptResult
        {
            SblRejectDocument = -4,
            SblFatalError = -1
        }


        /// <summary>
        /// Records which Load method ran last. ReleaseCOMObjects resets it to
        /// UnknownValidationScript. Dispatch in the Trigger methods goes by the runtime type of the
        /// script object.
        /// </summary>
        private enum ValidationSriptKind
        {
            UnknownValidationScript = 0,
            RecognitionValidationScript = 1,
            DocumentValidationScript = 2,
            FolderValidationScript = 3,
            FieldTypeValidationScript = 4,
        }

        /// <summary>
        /// Guards Dispose so its release steps run only once per instance.
        /// </summary>
        private bool m_bDispose = false;

        #endregion    
        #region Public Operations

        /// <summary>

        /// Whether the loaded script suppresses field events when the document is closed

        /// </summary>

        public bool SuppressFieldEventsOnDocClose
        {
            get
            {
                // Set while a validation script is created, from the last
                // SuppressFieldEventsOnDocClose attribute on its class. Neither ReleaseCOMObjects
                // nor a script without the attribute resets it, so it keeps the value from the
                // most recent validation script that carried one.
                return m_bSuppressFieldEventsOnDocClose;
            }
        }

        /// <summary>

        /// Load the specified assemby and detect what validation script type it is using reflection

        /// </summary>

        /// <param name="oDocument">The document to load a script into</param>

        /// <param name="strAssembly">The assembly file path</param>

        /// <param name="strUserID">User login</param>

        public void LoadDocumentScript(object oDocument, string strAssembly, ApplicationEnum eApplication, string strUserID)
        {
            // A null document leaves every member as it was. Otherwise the batch wrapper is built
            // from the document's own batch, and TriggerBatchLoad and TriggerBatchUnload later
            // pass that batch to the script.
            if (oDocument != null)
            {
                m_stScriptAssembly = strAssembly;
                m_eActiveScriptKind = ValidationSriptKind.DocumentValidationScript;

                m_oDocument = DocumentWrapperFactory.Create(oDocument);
                // m_oBatch is replaced without disposing a wrapper from an earlier load; the
                // wrappers are released together in ReleaseCOMObjects.
                m_oBatch = BatchWrapperFactory.Create(m_oDocument.Batch);
                // The document decides which script family is searched. Managed scripting needs a
                // class derived from NetScripting.DocumentValidationScript, otherwise from
                // Scripting.DocumentValidationScript. A script class of the other family is not
                // found, and m_oScriptObject becomes null.
                if (m_oDocument.IsManagedScripting)
                {
                    // The index field collection is needed only while the script is built, since
                    // each mapped FieldScript variable receives its own field object. The wrapper
                    // releases the collection when the using block ends.
                    using (var documentIndexFields = new ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IIndexFields>((Galtarix.Capture.CaptureModule.InteropServices.IIndexFields)m_oDocument.IndexFields))
                    {
                        m_oScriptObject = CreateValidationScriptObject(strAssembly,
                            typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript),
                            documentIndexFields.WrappedObject,
                            eApplication,
                            strUserID);
                    }
                }
                else
                {
                    Galtarix.AscentCaptureModule.IndexFields documentIndexFields = (Galtarix.AscentCaptureModule.IndexFields)m_oDocument.IndexFields;
                    // The unmanaged overload takes the class-typed collection, reads each
                    // variable's field through its indexer and maps the variables before it
                    // returns.
                    m_oScriptObject = CreateValidationScriptObject(strAssembly,
                        typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript),
                        documentIndexFields,
                        eApplication, strUserID);

                    // For a COM-backed collection the empty using block disposes the ComDisposer
                    // straight away, releasing the runtime callable wrapper once script creation
                    // has finished.
                    if (Marshal.IsComObject(documentIndexFields))
                    {
                        using (new ComDisposer(documentIndexFields))
                        {
                        }
                    }
                }
            }
        }

        /// <summary>

        /// Load the specified assembly and create an instance of its FieldScript derived object

        /// </summary>

        /// <param name="oIndexField">The index field object</param>

        /// <param name="strAssembly">The assembly file path</param>

        /// <param name="eApplication">Calling application</param>

        public void LoadFieldScript(object oIndexField, string strAssembly, ApplicationEnum eApplication, string strUserID)
        {
            // A null field changes nothing. A non-empty assembly path is registered as the custom
            // script for this field's type name before the script is built, so
            // CreateFieldScriptWithDefault finds it in m_oAssemblies. A type name that is already
            // registered keeps its first assembly.
            if (oIndexField != null)
            {
                m_stScriptAssembly = strAssembly;
                m_eActiveScriptKind = ValidationSriptKind.FieldTypeValidationScript;

                // The wrapper is kept in m_oIndexField. The Trigger methods use it in field-script
                // mode, and GetIndexFieldObject reads its Type to find the matching FieldScript
                // member.
                m_oIndexField = FieldWrapperFactory.Create(oIndexField);
                if (strAssembly != string.Empty)
                {
                    AddCustomFieldScript(m_oIndexField.TypeName, strAssembly);
                }
                // The Trigger methods treat this instance as a field script while m_oDocument and
                // m_oFolder are both null, and then use m_oScriptObject and m_oIndexField
                // directly. With no custom and no default script the result is null and those
                // events do nothing.
                m_oScriptObject = CreateFieldScriptWithDefault(m_oIndexField, eApplication, strUserID);
            }
        }

        /// <summary>
        /// Builds the script object for one index field from up to two sources: a custom assembly
        /// registered for the field's type name in m_oAssemblies, and a default assembly named in
        /// the field type's custom storage. With both, the custom script is returned and holds the
        /// default one in its _defaultScript field. With only one, that script is returned, and
        /// with neither the result is null.
        /// </summary>
        private object CreateFieldScriptWithDefault(IFieldWrapper indexField, ApplicationEnum eApplication, string strUserID)
        {
            string defaultScriptAssembly = string.Empty;
            bool defaultScriptAssemblyExists = true;

            ManagedIndexFieldWrapper managedIndexField = indexField as ManagedIndexFieldWrapper;
            // Only the managed wrapper can report whether the storage string exists. For other
            // wrappers the read is attempted anyway, and a failure is absorbed by the empty catch,
            // leaving the path empty.
            if (managedIndexField != null)
            {
                defaultScriptAssemblyExists = managedIndexField.HasTypeCustomStorageString("Galtarix.ExternalField.Assembly");
            }

            if (defaultScriptAssemblyExists)
            {
                try
                {
                    defaultScriptAssembly = indexField.GetTypeCustomStorageString("Galtarix.ExternalField.Assembly");
                    // A stored path that no longer exists is replaced by the same file name in the
                    // program folder. For example, a stored X:\Ext\Field.dll becomes Field.dll
                    // under AscentInfo.ExePath. That path is not checked again, so a missing file
                    // surfaces as an exception from Assembly.LoadFrom below.
                    if (!string.IsNullOrEmpty(defaultScriptAssembly) && System.IO.File.Exists(defaultScriptAssembly) == false)
                    {
                        string defaultScriptAssemblyName = System.IO.Path.GetFileName(defaultScriptAssembly);
                        defaultScriptAssembly = System.IO.Path.Combine(AscentInfo.ExePath, defaultScriptAssemblyName);
                    }
                }
                catch
                {
                }
            }

            object customScript = null;
            // The custom script is matched against the FieldScript base of the field's own family.
            // The default script below is always matched against NetScripting.FieldScript.
            Type baseType = indexField.IsManagedScripting ?
                typeof(Galtarix.AscentCapture.NetScripting.FieldScript) :
                typeof(Galtarix.AscentCapture.Scripting.FieldScript);
            // m_oAssemblies is keyed by field type name, so every field of one type shares the
            // same custom assembly.
            if (m_oAssemblies.ContainsKey(indexField.TypeName))
            {
                Assembly customAssembly = (Assembly)m_oAssemblies[indexField.TypeName];
                customScript = CreateFieldScriptObject(customAssembly, baseType,
                    indexField, eApplication, strUserID);
                if (defaultScriptAssembly != string.Empty)
                {
                    baseType = typeof(Galtarix.AscentCapture.NetScripting.FieldScript);
                    Assembly defaultAssembly = Assembly.LoadFrom(defaultScriptAssembly);
                    // The default script stores its field under the field name plus
                    // _defaultScript, so it gets its own cache key and does not displace the
                    // custom script's entry for the same field.
                    object defaultScript = CreateFieldScriptObject(defaultAssembly, baseType,
                        indexField, eApplication, strUserID, "_defaultScript");

                    // The custom instance receives the default one through the non-public
                    // _defaultScript field of NetScripting.FieldScript, found by name with
                    // GetFieldFromName.
                    FieldInfo defaultScriptInfo = GetFieldFromName(baseType, "_defaultScript");
                    defaultScriptInfo.SetValue(customScript, defaultScript);
                }
            }
            else if (defaultScriptAssembly != string.Empty)
            {
                // Without a custom assembly the default script is returned on its own, matched
                // against the NetScripting base whatever the field's family is.
                baseType = typeof(Galtarix.AscentCapture.NetScripting.FieldScript);
                Assembly defaultAssembly = Assembly.LoadFrom(defaultScriptAssembly);
                customScript = CreateFieldScriptObject(defaultAssembly, baseType,
                    indexField, eApplication, strUserID);
            }
            return customScript;
        }

        /// <summary>

        /// Load the specified assemby and detect what validation script type it is using reflection

        /// </summary>

        /// <param name="oFolder">The Folder to load a script into</param>

        /// <param name="strAssembly">The assembly file path</param>

        /// <param name="strUserID">User login</param>

        public void LoadFolderScript(object oFolder, string strAssembly, ApplicationEnum eApplication, string strUserID)
        {
            // Same flow as LoadDocumentScript, but for folders. The folder's batch is wrapped for
            // the batch events, and the folder's IndexFields collection, cast to the interop type
            // of its family, feeds the variable wiring in CreateValidationScriptObject.
            if (oFolder != null)
            {
                m_stScriptAssembly = strAssembly;
                m_eActiveScriptKind = ValidationSriptKind.FolderValidationScript;

                m_oFolder = FolderWrapperFactory.Create(oFolder);
                m_oBatch = BatchWrapperFactory.Create(m_oFolder.Batch);
                if (!m_oFolder.IsManagedScripting)
                {
                    m_oScriptObject = CreateValidationScriptObject(strAssembly,
    typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript),
    (Galtarix.AscentCaptureModule.IndexFields)m_oFolder.IndexFields, eApplication, strUserID);
                }
                else
                {
                    m_oScriptObject = CreateValidationScriptObject(strAssembly,
typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript),
(Galtarix.Capture.CaptureModule.InteropServices.IIndexFields)m_oFolder.IndexFields, eApplication, strUserID);
                }
            }
        }

        /// <summary>

        /// Load the specified assembly and detect what recognition script type it is using reflection

        /// </summary>

        /// <param name="strAssembly">The assembly file path</param>

        public void LoadRecognitionScript(string strAssembly)
        {
            // Recognition scripts need no document, folder or field, and this method does not set
            // m_oBatch. Their events go through TriggerRecognitionLoading and
            // TriggerRecognitionUnloading.
            m_stScriptAssembly = strAssembly;
            m_eActiveScriptKind = ValidationSriptKind.RecognitionValidationScript;

            m_oScriptObject = CreateRecognitionScriptObject(strAssembly);
        }

        /// <summary>

        /// Add a custom field script assembly to be used for the given field type 

        /// </summary>

        /// <param name="strFieldTypeName">Field type name</param>

        /// <param name="strAssembly">The assembly file path</param>

        public void AddCustomFieldScript(string strFieldTypeName, string strAssembly)
        {
            // The assembly is loaded as soon as it is registered, through LoadScriptAssembly so
            // that the debug-path redirection applies. A second call for a type name that is
            // already registered, or a null or empty path, is ignored. The table is cleared only
            // in Dispose, so registrations outlive ReleaseCOMObjects.
            if (!m_oAssemblies.ContainsKey(strFieldTypeName) && !string.IsNullOrEmpty(strAssembly))
            {
                m_oAssemblies.Add(strFieldTypeName, LoadScriptAssembly(strAssembly));
            }
        }

        /// <summary>

        /// Return the index field value held by the FieldScript object (or SBLField object if the index field is not mapped in the current script)

        /// </summary>

        /// <param name="strIndexFieldName">Name of the index field to be read/returned</param>

        /// <param name="strDefaultValue">Default value to be returned in case the index field cannot be retrieved for some reason</param>

        /// <returns>The value of the index field</returns>

        public string GetIndexFieldValue(string strIndexFieldName, string strDefaultValue)
        {
            // strDefaultValue is returned unchanged when no script is loaded, when the script is a
            // recognition script of either family, or when no field object is found for the name.
            string strValue = strDefaultValue;

            // Validate Core22.GetIndexFieldValue is not supported when validation script is a Recognition Script
            if ((m_oScriptObject != null) && (!m_oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.RecognitionScript))
                && !m_oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript))))
            {
                // The name may carry a table and a row. Amount<tab>#Items<tab>#2 reads field
                // Amount in row 2 of table Items, and a plain Amount reads the field outside any
                // table.
                IndexFieldTableInfo oIndexFieldInfo = ParseTableInfo(strIndexFieldName);
                IFieldWrapper oField = GetIndexFieldObject(m_oScriptObject, oIndexFieldInfo.FieldName,
                    oIndexFieldInfo.TableName, oIndexFieldInfo.RowNumber);
                if (oField != null)
                {
                    // Reading a table field can re-cache the row's wrapper and repoint the script
                    // variable at that row, through GetIndexFieldObject.
                    strValue = oField.get_Value();
                }
            }
            return strValue;
        }

        /// <summary>

        /// Write the specified value to the corresponding field in the FieldScript object (or SBLField object if the index field is not mapped in the current script)

        /// </summary>

        /// <param name="strIndexFieldName">Name of the field to be set</param>

        /// <param name="strValue">Value to be set into the field</param>

        public void SetIndexFieldValue(string strIndexFieldName, string strValue)
        {
            // Mirrors GetIndexFieldValue. The value is written only when a non-recognition script
            // is loaded and a field object is found. Otherwise the call has no effect and reports
            // nothing.
            IFieldWrapper oField = null;
            // Validate Core22.SetIndexFieldValue is not supported when validation script is a Recognition Script
            if ((m_oScriptObject != null) && (!m_oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.RecognitionScript))
                && !m_oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript))))
            {
                IndexFieldTableInfo oIndexFieldInfo = ParseTableInfo(strIndexFieldName);
                oField = GetIndexFieldObject(m_oScriptObject, oIndexFieldInfo.FieldName,
                    oIndexFieldInfo.TableName, oIndexFieldInfo.RowNumber);
            }
            if (oField != null)
            {
                // set_Value takes the value by reference to match the wrapper's signature. The
                // parameter is a local copy, so the caller's string is not changed.
                oField.set_Value(ref strValue);
            }
        }

        /// <summary>

        /// Notify the validation script that batch is about to be loaded for processing

        /// </summary>



        public void TriggerBatchLoad()
        {
            // Runs only when both a script and a batch are present. The base type is chosen by
            // testing the script's runtime type against the four validation bases in turn, and
            // InvokeScriptMethod looks up the non-public RaiseBatchLoadingEvent on that base.
            if (m_oScriptObject != null && m_oBatch != null)
            {
                Type oScriptObjType = m_oScriptObject.GetType();
                Type oType = null;
                if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript);
                }
                else if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript);
                }
                else if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript);
                }
                else if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript);
                }
                try
                {
                    // The batch is passed as the raw object held by the wrapper.
                    InvokeScriptMethod(oType, m_oScriptObject, "RaiseBatchLoadingEvent", new object[] { m_oBatch.Batch });
                }
                catch (System.Reflection.TargetInvocationException e)
                {
                    // An exception thrown inside the script arrives wrapped in
                    // TargetInvocationException. It leaves this method as a COMException for
                    // reject and fatal errors, and otherwise as an Exception prefixed with the
                    // script path.
                    RethrowExceptionWithPrefix(e);
                }
            }

        }



        /// <summary>

        /// Notify the validation script that batch is done processing

        /// </summary>
        public void TriggerBatchUnload()
        {
            // Same dispatch as TriggerBatchLoad, but for the unloading event. The finally block
            // then releases the wrappers, the cached fields and the script itself, so a Load
            // method has to run again before any further events.
            if (m_oScriptObject != null && m_oBatch != null)
            {
                Type oScriptObjType = m_oScriptObject.GetType();
                Type oType = null;
                if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript);
                }
                else if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript);
                }
                else if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript);
                }
                else if (oScriptObjType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript)))
                {
                    oType = typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript);
                }
                try
                {
                    InvokeScriptMethod(oType, m_oScriptObject, "RaiseBatchUnloadingEvent", new object[] { m_oBatch.Batch });
                }
                catch (System.Reflection.TargetInvocationException e)
                {
                    RethrowExceptionWithPrefix(e);
                }
                finally
                {
                    // Released after the unload event, whether it succeeded or threw.
                    this.ReleaseCOMObjects();
                }
            }
        }
        /// <summary>

        /// Notify the Document validation script that document validation is about to occur

        /// </summary>

        /// <param name="bAlreadyProcessed">The document is already processed? otherwise it is not yet</param>

        /// <param name="bSaveAndSkip">Do save and skip from document processsing</param>

        public void TriggerDocumentPreProcessing(bool bAlreadyProcessed, ref bool bSaveAndSkip)
        {
            // Compatibility form of TriggerDocumentPreProcessing2. The validation message, the
            // active field name and the bool result are discarded, so a ValidationErrorException
            // from the script is absorbed here and only bSaveAndSkip reaches the caller.
            string strValidationErrorMessage = string.Empty;
            string strActiveIndexFieldName = string.Empty;
            TriggerDocumentPreProcessing2(bAlreadyProcessed, ref bSaveAndSkip, ref strValidationErrorMessage, ref strActiveIndexFieldName);
        }

        /// <summary>

        /// Notify the Document validation script that document validation is done

        /// </summary>

        /// <param name="bDataAccepted">Indicates whether Capture user accepted data or rejected them</param>

        public void TriggerDocumentPostProcessing(bool bDataAccepted)
        {
            // Compatibility form of TriggerDocumentPostProcessing2. The message, field name and
            // bool result are discarded in the same way.
            string strValidationErrorMessage = string.Empty;
            string strActiveIndexFieldName = string.Empty;
            TriggerDocumentPostProcessing2(bDataAccepted, ref strValidationErrorMessage, ref strActiveIndexFieldName);
        }

        /// <summary>

        /// Notify the Document validation script that document validation is about to occur

        /// </summary>

        /// <param name="bAlreadyProcessed">The document is already processed? otherwise it is not yet</param>

        /// <param name="bSaveAndSkip">Do save and skip from document processsing</param>

        public bool TriggerDocumentPreProcessing2(bool bAlreadyProcessed, ref bool bSaveAndSkip,
            ref string strValidationErrorMessage, ref string strActiveIndexFieldName)
        {
            // Returns true unless the script throws a ValidationErrorException. In that case the
            // message and field name are filled in and false is returned. HandleFieldException
            // rethrows any other script exception.
            bool bReturn = true;
            try
            {
                if (m_oScriptObject != null && m_oDocument != null)
                {
                    // The event-args class differs between the two script families, so the
                    // returned object is cast per family before SaveAndSkip is copied back to the
                    // caller.
                    if (!m_oDocument.IsManagedScripting)
                    {
                        Galtarix.AscentCapture.Scripting.PreDocumentEventArgs eventArgs = (Galtarix.AscentCapture.Scripting.PreDocumentEventArgs)InvokeScriptMethod(
                         typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript),
                         m_oScriptObject,
                         "RaiseDocumentPreProcessingEvent",
                         new object[] { m_oDocument.Document, bAlreadyProcessed });
                        bSaveAndSkip = eventArgs.SaveAndSkip;
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.PreDocumentEventArgs eventArgs = (Galtarix.AscentCapture.NetScripting.PreDocumentEventArgs)InvokeScriptMethod(
                          typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript),
                          m_oScriptObject,
                          "RaiseDocumentPreProcessingEvent",
                          new object[] { m_oDocument.Document, bAlreadyProcessed });
                        bSaveAndSkip = eventArgs.SaveAndSkip;
                    }
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                // strValidationErrorMessage and strActiveIndexFieldName are written only on this
                // path and otherwise keep the caller's values.
                bReturn = HandleFieldException(e, ref strValidationErrorMessage, ref strActiveIndexFieldName);
            }
            return bReturn;
        }

        /// <summary>

        /// Notify the Document validation script that document validation is done

        /// </summary>

        /// <param name="bDataAccepted">Indicates whether Capture user accepted data or rejected them</param>

        public bool TriggerDocumentPostProcessing2(bool bDataAccepted,
            ref string strValidationErrorMessage, ref string strActiveIndexFieldName)
        {
            // Same result contract as TriggerDocumentPreProcessing2. The script receives the
            // document and whether the data were accepted, and its return value is not read.
            bool bReturn = true;
            try
            {
                if (m_oScriptObject != null && m_oDocument != null)
                {
                    // The family is taken from the document rather than from the script object, so
                    // it has to match the family the script was loaded with.
                    Type oType = m_oDocument.IsManagedScripting ?
                         typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript) :
                         typeof(Galtarix.AscentCapture.Scripting.DocumentValidationScript);
                    InvokeScriptMethod(oType,
                        m_oScriptObject,
                        "RaiseDocumentPostProcessingEvent",
                        new object[] { m_oDocument.Document, bDataAccepted });
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                bReturn = HandleFieldException(e, ref strValidationErrorMessage, ref strActiveIndexFieldName);
            }
            return bReturn;
        }

        /// <summary>

        /// Notify the Field validation or recognition formatter script that the specified index field value is about to be treated for error checking

        /// or validation processing. This gives the opportunity for the script to modify the value for error checking/validation processing.

        /// </summary>

        /// <param name="strIndexFieldName">Name of the field being currently manipulated</param>

        /// <param name="strDisplayValue">Value of the field just entered by the user</param>

        public void TriggerFieldFormatting(string strIndexFieldName, ref string strDisplayValue)
        {
            // In document or folder mode the event goes to the FieldScript variable mapped to the
            // field name. A name with no mapped variable leaves strDisplayValue unchanged. The
            // table and row suffix is removed before that lookup, so all rows of a table column
            // share one variable.
            IndexFieldTableInfo oIndexFieldInfo = ParseTableInfo(strIndexFieldName);
            object oFieldScriptObject = null;

            // Whether the validation script is managed decides both the handler type used to
            // rebind the event and which event-args class is built below.
            bool bIsManagedApiObject = IsManagedApiObject(m_oScriptObject);

            IFieldWrapper oIndexFieldObj = null;
            if (m_oDocument != null || m_oFolder != null)
            {
                oFieldScriptObject = FindIndexFieldVariable(oIndexFieldInfo.FieldName);
                if (oFieldScriptObject != null)
                {
                    FieldInfo oEventSlot = null;
                    if (!bIsManagedApiObject)
                    {
                        // The slot is the FieldScript base field whose type is the formatting
                        // handler delegate; its name is also the event name used by
                        // OverrideIndexFieldEventHandler.
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.Scripting.FieldScript), typeof(Galtarix.AscentCapture.Scripting.FormatFieldEventHandler));
                    }
                    else
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.NetScripting.FieldScript), typeof(Galtarix.AscentCapture.NetScripting.FormatFieldEventHandler));
                    }
                    // The handler is rebound on every call. A method on the validation script
                    // named after the field and the slot, when one exists, is passed to the
                    // variable's OverrideFieldFormattingEventHandler.
                    OverrideIndexFieldEventHandler(oIndexFieldInfo.FieldName,
                        oFieldScriptObject,
                        m_oScriptObject,
                        oEventSlot);
                    // For a name with a table, fetching the field object also points the variable
                    // at the requested row, so the handler sees that row's field.
                    oIndexFieldObj = GetIndexFieldObject(m_oScriptObject, oIndexFieldInfo.FieldName,
                        oIndexFieldInfo.TableName, oIndexFieldInfo.RowNumber);
                }
            }
            else
            {
                // In field-script mode the loaded FieldScript itself receives the event, with the
                // field it was created for.
                oFieldScriptObject = m_oScriptObject;
                oIndexFieldObj = m_oIndexField;
                bIsManagedApiObject = IsManagedApiObject(m_oScriptObject);
            }

            if (oFieldScriptObject != null)
            {
                try
                {
                    if (!bIsManagedApiObject)
                    {
                        Galtarix.AscentCapture.Scripting.FormatFieldEventArgs oEventArgs;
                        // The wrapper kind decides which raw field the args wrap. An
                        // IndexFieldWrapper carries an IndexField, and any other wrapper is taken
                        // as a BatchField.
                        if (oIndexFieldObj is IndexFieldWrapper)
                        {
                            oEventArgs = new Galtarix.AscentCapture.Scripting.FormatFieldEventArgs(
                                (Galtarix.AscentCaptureModule.IndexField)oIndexFieldObj.Field,
                                strDisplayValue);
                        }
                        else
                        {
                            oEventArgs = new Galtarix.AscentCapture.Scripting.FormatFieldEventArgs(
                                (Galtarix.AscentCaptureModule.BatchField)oIndexFieldObj.Field,
                                strDisplayValue);
                        }
                        object[] eventArgs = { oEventArgs };
                        InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.Scripting.FieldScript), oFieldScriptObject,
                            "RaiseFieldFormattingEvent", eventArgs);
                        // Handlers change the display value on the args object, so it is read back
                        // after the call instead of from a return value.
                        strDisplayValue = oEventArgs.DisplayValue;
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.FormatFieldEventArgs oEventArgs;
                        // In the managed family a ManagedIndexFieldWrapper carries an IIndexField,
                        // and any other wrapper is taken as an IBatchField.
                        if (oIndexFieldObj is ManagedIndexFieldWrapper)
                        {
                            oEventArgs = new Galtarix.AscentCapture.NetScripting.FormatFieldEventArgs(
                                (Galtarix.Capture.CaptureModule.InteropServices.IIndexField)oIndexFieldObj.Field,
                                strDisplayValue);
                        }
                        else
                        {
                            oEventArgs = new Galtarix.AscentCapture.NetScripting.FormatFieldEventArgs(
                                (Galtarix.Capture.CaptureModule.InteropServices.IBatchField)oIndexFieldObj.Field,
                                strDisplayValue);
                        }
                        object[] eventArgs = { oEventArgs };
                        InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.NetScripting.FieldScript), oFieldScriptObject,
                            "RaiseFieldFormattingEvent", eventArgs);
                        strDisplayValue = oEventArgs.DisplayValue;
                    }
                }
                catch (System.Reflection.TargetInvocationException e)
                {
                    RethrowExceptionWithPrefix(e);
                }
            }
        }

        /// <summary>
        /// Variant that receives the field object from the caller. Without one it falls back to
        /// TriggerFieldFormatting. With one, in document or folder mode the mapped variable is
        /// first repointed at that object through SetIndexField, and the args are built from the
        /// raw object rather than from the wrapper.
        /// </summary>
        public void TriggerFieldFormatting2(object oIndexField, string strIndexFieldName,
            ref string strDisplayValue)
        {
            if (oIndexField == null)
            {
                TriggerFieldFormatting(strIndexFieldName, ref strDisplayValue);
                return;
            }

            IndexFieldTableInfo oIndexFieldInfo = ParseTableInfo(strIndexFieldName);
            object oFieldScriptObject = null;
            bool bIsManagedApiObject = IsManagedApiObject(m_oScriptObject);
            // The caller's object is wrapped here, and the wrapper type, not the raw object,
            // decides which cast the args constructor gets below.
            IFieldWrapper oIndexFieldObj = FieldWrapperFactory.Create(oIndexField);
            if (m_oDocument != null || m_oFolder != null)
            {
                oFieldScriptObject = FindIndexFieldVariable(oIndexFieldInfo.FieldName);
                if (oFieldScriptObject != null)
                {
                    FieldInfo oEventSlot = null;
                    if (!bIsManagedApiObject)
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.Scripting.FieldScript), typeof(Galtarix.AscentCapture.Scripting.FormatFieldEventHandler));
                    }
                    else
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.NetScripting.FieldScript), typeof(Galtarix.AscentCapture.NetScripting.FormatFieldEventHandler));
                    }
                    OverrideIndexFieldEventHandler(oIndexFieldInfo.FieldName,
                        oFieldScriptObject,
                        m_oScriptObject,
                        oEventSlot);
                    // The row number is cached as its decimal text. Row 2 of table Items for field
                    // Amount gives the key |Items|2Amount. Without a table both parts are empty
                    // and the key is ||Amount.
                    if (!string.IsNullOrEmpty(oIndexFieldInfo.TableName))
                    {
                        SetIndexField(oFieldScriptObject, oIndexFieldObj, oIndexFieldInfo.FieldName,
                                oIndexFieldInfo.TableName, oIndexFieldInfo.RowNumber.ToString());
                    }
                    else
                    {
                        SetIndexField(oFieldScriptObject, oIndexFieldObj, oIndexFieldInfo.FieldName,
                                "", "");
                    }
                }
            }
            else
            {
                // In field-script mode the caller's object goes only into the event args, and the
                // script's stored field is not replaced.
                oFieldScriptObject = m_oScriptObject;
                bIsManagedApiObject = IsManagedApiObject(m_oScriptObject);
            }

            if (oFieldScriptObject != null)
            {
                try
                {
                    if (!bIsManagedApiObject)
                    {
                        Galtarix.AscentCapture.Scripting.FormatFieldEventArgs oEventArgs;
                        if (oIndexFieldObj is IndexFieldWrapper)
                        {
                            oEventArgs = new Galtarix.AscentCapture.Scripting.FormatFieldEventArgs(
                                (Galtarix.AscentCaptureModule.IndexField)oIndexField,
                                strDisplayValue);
                        }
                        else
                        {
                            oEventArgs = new Galtarix.AscentCapture.Scripting.FormatFieldEventArgs(
                                (Galtarix.AscentCaptureModule.BatchField)oIndexField,
                                strDisplayValue);
                        }
                        object[] eventArgs = { oEventArgs };
                        InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.Scripting.FieldScript), oFieldScriptObject,
                            "RaiseFieldFormattingEvent", eventArgs);
                        strDisplayValue = oEventArgs.DisplayValue;
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.FormatFieldEventArgs oEventArgs;
                        if (oIndexFieldObj is ManagedIndexFieldWrapper)
                        {
                            oEventArgs = new Galtarix.AscentCapture.NetScripting.FormatFieldEventArgs(
                                (Galtarix.Capture.CaptureModule.InteropServices.IIndexField)oIndexField,
                                strDisplayValue);
                        }
                        else
                        {
                            oEventArgs = new Galtarix.AscentCapture.NetScripting.FormatFieldEventArgs(
                                (Galtarix.Capture.CaptureModule.InteropServices.IBatchField)oIndexField,
                                strDisplayValue);
                        }
                        object[] eventArgs = { oEventArgs };
                        InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.NetScripting.FieldScript), oFieldScriptObject,
                            "RaiseFieldFormattingEvent", eventArgs);
                        strDisplayValue = oEventArgs.DisplayValue;
                    }
                }
                catch (System.Reflection.TargetInvocationException e)
                {
                    RethrowExceptionWithPrefix(e);
                }
            }
        }



        /// <summary>
        /// Same variable lookup and handler rebinding as TriggerFieldFormatting, with the
        /// pre-processing handler type. Returns false with the message and field name filled in
        /// when the script raises a ValidationErrorException, and true otherwise. That includes a
        /// name with no mapped variable, in which case both skip flags keep the caller's values.
        /// </summary>
        public bool TriggerFieldPreProcessing(
            string strIndexFieldName,
            ref bool bSaveAndSkipDocumentOrFolder,
            ref bool bSaveAndSkipField,
            ref string strValidationErrorMessage,
            ref string strActiveIndexFieldName)
        {
            IndexFieldTableInfo oIndexFieldInfo = ParseTableInfo(strIndexFieldName);
            bool bReturn = true;

            object oFieldScriptObject = null;
            bool bIsManagedApiObject = IsManagedApiObject(m_oScriptObject);
            IFieldWrapper oIndexFieldObj = null;
            if (m_oDocument != null || m_oFolder != null)
            {
                oFieldScriptObject = FindIndexFieldVariable(oIndexFieldInfo.FieldName);
                if (oFieldScriptObject != null)
                {
                    FieldInfo oEventSlot = null;
                    if (!bIsManagedApiObject)
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.Scripting.FieldScript), typeof(Galtarix.AscentCapture.Scripting.PreFieldEventHandler));
                    }
                    else
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.NetScripting.FieldScript), typeof(Galtarix.AscentCapture.NetScripting.PreFieldEventHandler));
                    }

                    OverrideIndexFieldEventHandler(oIndexFieldInfo.FieldName,
                        oFieldScriptObject,
                        m_oScriptObject,
                        oEventSlot);
                    // The wrapper comes from the cache or from the variable's field, and for table
                    // names from the requested row.
                    oIndexFieldObj = GetIndexFieldObject(m_oScriptObject, oIndexFieldInfo.FieldName,
                        oIndexFieldInfo.TableName, oIndexFieldInfo.RowNumber);
                }

            }
            else
            {
                oFieldScriptObject = m_oScriptObject;
                oIndexFieldObj = m_oIndexField;
            }

            if (oFieldScriptObject != null)
            {
                try
                {
                    // Only the raw field is passed. RaiseFieldPreProcessingEvent builds and
                    // returns the args, whose SkipMode is mapped onto the two flags.
                    object[] eventArgs = { oIndexFieldObj.Field };
                    if (!bIsManagedApiObject)
                    {
                        Galtarix.AscentCapture.Scripting.PreFieldEventArgs oEventArgs =
                            (Galtarix.AscentCapture.Scripting.PreFieldEventArgs)InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.Scripting.FieldScript), oFieldScriptObject,
                            "RaiseFieldPreProcessingEvent", eventArgs);
                        // Both flags are cleared before the mapping, so any SkipMode other than
                        // the two checked below returns both as false. SaveAndSkipAll sets only
                        // the document-or-folder flag, and SaveAndSkipField sets only the field
                        // flag.
                        bSaveAndSkipDocumentOrFolder = false;
                        bSaveAndSkipField = false;
                        if (oEventArgs.SkipMode == Galtarix.AscentCapture.Scripting.PreFieldEventArgs.SkipModeEnum.SaveAndSkipAll)
                        {
                            bSaveAndSkipDocumentOrFolder = true;
                        }
                        else if (oEventArgs.SkipMode == Galtarix.AscentCapture.Scripting.PreFieldEventArgs.SkipModeEnum.SaveAndSkipField)
                        {
                            bSaveAndSkipField = true;
                        }
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.PreFieldEventArgs oEventArgs =
                            (Galtarix.AscentCapture.NetScripting.PreFieldEventArgs)InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.NetScripting.FieldScript), oFieldScriptObject,
                            "RaiseFieldPreProcessingEvent", eventArgs);
                        bSaveAndSkipDocumentOrFolder = false;
                        bSaveAndSkipField = false;
                        if (oEventArgs.SkipMode == Galtarix.AscentCapture.NetScripting.PreFieldEventArgs.SkipModeEnum.SaveAndSkipAll)
                        {
                            bSaveAndSkipDocumentOrFolder = true;
                        }
                        else if (oEventArgs.SkipMode == Galtarix.AscentCapture.NetScripting.PreFieldEventArgs.SkipModeEnum.SaveAndSkipField)
                        {
                            bSaveAndSkipField = true;
                        }
                    }
                }
                catch (System.Reflection.TargetInvocationException e)
                {
                    // On a validation error the skip flags keep whatever they held before the
                    // call, because the assignments above are skipped.
                    bReturn = HandleFieldException(e, ref strValidationErrorMessage, ref strActiveIndexFieldName);
                }
            }
            return bReturn;
        }

        /// <summary>
        /// Same lookup, rebinding and return contract as TriggerFieldPreProcessing, with the
        /// post-processing handler. The script receives the field and the value the user entered,
        /// and nothing is copied back except the error details.
        /// </summary>
        public bool TriggerFieldPostProcessing(string strIndexFieldName,
            string strEnteredValue,
            ref string strValidationErrorMessage,
            ref string strActiveIndexFieldName)
        {
            IndexFieldTableInfo oIndexFieldInfo = ParseTableInfo(strIndexFieldName);
            bool bReturn = true;

            object oFieldScriptObject = null;
            bool bIsManagedApiObject = IsManagedApiObject(m_oScriptObject);
            IFieldWrapper oIndexFieldObj = null;
            if (m_oDocument != null || m_oFolder != null)
            {
                oFieldScriptObject = FindIndexFieldVariable(oIndexFieldInfo.FieldName);
                if (oFieldScriptObject != null)
                {
                    FieldInfo oEventSlot = null;
                    if (!bIsManagedApiObject)
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.Scripting.FieldScript), typeof(Galtarix.AscentCapture.Scripting.PostFieldEventHandler));
                    }
                    else
                    {
                        oEventSlot = GetFieldFromType(typeof(Galtarix.AscentCapture.NetScripting.FieldScript), typeof(Galtarix.AscentCapture.NetScripting.PostFieldEventHandler));
                    }
                    OverrideIndexFieldEventHandler(oIndexFieldInfo.FieldName,
                        oFieldScriptObject,
                        m_oScriptObject,
                        oEventSlot);
                    oIndexFieldObj = GetIndexFieldObject(m_oScriptObject, oIndexFieldInfo.FieldName,
                        oIndexFieldInfo.TableName, oIndexFieldInfo.RowNumber);
                }
            }
            else
            {
                oFieldScriptObject = m_oScriptObject;
                oIndexFieldObj = m_oIndexField;
            }

            if (oFieldScriptObject != null)
            {
                try
                {
                    object[] eventArgs = { oIndexFieldObj.Field, strEnteredValue };
                    // For post-processing, the managed or unmanaged base type comes from the script
                    // object that is invoked.
                    Type baseType = IsManagedApiObject(oFieldScriptObject) ?
                         typeof(Galtarix.AscentCapture.NetScripting.FieldScript) :
                         typeof(Galtarix.AscentCapture.Scripting.FieldScript);
                    InvokeScriptMethod(
                             baseType, oFieldScriptObject,
                            "RaiseFieldPostProcessingEvent", eventArgs);
                }
                catch (System.Reflection.TargetInvocationException e)
                {
                    bReturn = HandleFieldException(e, ref strValidationErrorMessage, ref strActiveIndexFieldName);
                }
            }
            return bReturn;

        }

        /// <summary>

        /// Notify the Folder validation script that folder validation is about to occur

        /// </summary>

        /// <param name="bAlreadyProcessed">The folder is already processed? otherwise it is not yet</param>

        /// <param name="bSaveAndSkip">Do save and skip from folder processsing</param>

        public void TriggerFolderPreProcessing(bool bAlreadyProcessed, ref bool bSaveAndSkip)
        {
            // Unlike the document events there is no validation-message path here. Every script
            // exception, a ValidationErrorException included, goes to RethrowExceptionWithPrefix
            // and is thrown to the caller.
            try
            {
                if (m_oScriptObject != null && m_oFolder != null)
                {
                    Type oType = m_oFolder.IsManagedScripting ?
                       typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript) :
                       typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript);
                    // The folder's family picks the args class for the cast. oType above already
                    // holds the matching base type.
                    if (!m_oFolder.IsManagedScripting)
                    {
                        Galtarix.AscentCapture.Scripting.PreFolderEventArgs oEventArgs = (Galtarix.AscentCapture.Scripting.PreFolderEventArgs)InvokeScriptMethod(
                         oType,
                         m_oScriptObject,
                         "RaiseFolderPreProcessingEvent",
                         new object[] { m_oFolder.Folder, bAlreadyProcessed });
                        bSaveAndSkip = oEventArgs.SaveAndSkip;
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.PreFolderEventArgs oEventArgs = (Galtarix.AscentCapture.NetScripting.PreFolderEventArgs)InvokeScriptMethod(
                           oType,
                           m_oScriptObject,
                           "RaiseFolderPreProcessingEvent",
                           new object[] { m_oFolder.Folder, bAlreadyProcessed });
                        bSaveAndSkip = oEventArgs.SaveAndSkip;
                    }
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                RethrowExceptionWithPrefix(e);
            }
        }

        /// <summary>

        /// Notify the Folder validation script that document validation is done

        /// </summary>

        /// <param name="bDataAccepted">Indicates whether Capture user accepted data or rejected them</param>

        public void TriggerFolderPostProcessing(bool bDataAccepted)
        {
            // Passes the folder and the accepted flag, and the script's result is not read.
            // Nothing is raised unless a folder script is loaded.
            try
            {
                if (m_oScriptObject != null && m_oFolder != null)
                {
                    Type oType = m_oFolder.IsManagedScripting ?
                        typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript) :
                       typeof(Galtarix.AscentCapture.Scripting.FolderValidationScript);
                    InvokeScriptMethod(oType,
                        m_oScriptObject,
                        "RaiseFolderPostProcessingEvent",
                        new object[] { m_oFolder.Folder, bDataAccepted });
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                RethrowExceptionWithPrefix(e);
            }
        }

        /// <summary>

        /// Notify the recognition validation script that batch if about to be loaded for recognition processing

        /// </summary>

        /// <param name="bImageFileRequired">True if the script requires the image file name, else false</param>

        public void TriggerRecognitionLoading(ref bool bImageFileRequired)
        {
            // The current flag goes in as the event argument, and the bool returned by
            // RaiseBatchLoadingEvent overwrites bImageFileRequired.
            try
            {
                if (m_oScriptObject != null)
                {
                    // The recognition base of the script's own family is used, detected from the
                    // runtime type of m_oScriptObject.
                    Type oType = IsManagedApiObject(m_oScriptObject) ?
                           typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript) :
                           typeof(Galtarix.AscentCapture.Scripting.RecognitionScript);
                    bImageFileRequired = (bool)InvokeScriptMethod(oType,
                    m_oScriptObject, "RaiseBatchLoadingEvent", new object[] { bImageFileRequired });
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                RethrowExceptionWithPrefix(e);
            }
        }

        /// <summary>

        /// Notify the recognition validation script that batch has finished recognition processing

        /// </summary>

        public void TriggerRecognitionUnloading()
        {
            try
            {
                if (m_oScriptObject != null)
                {
                    // Called with a null argument array, which reflection accepts for a method
                    // that takes no parameters.
                    Type oType = IsManagedApiObject(m_oScriptObject) ?
                        typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript) :
                        typeof(Galtarix.AscentCapture.Scripting.RecognitionScript);
                    InvokeScriptMethod(oType,
                        m_oScriptObject, "RaiseBatchUnloadingEvent", null);
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                RethrowExceptionWithPrefix(e);
            }
        }

        /// <summary>

        /// Notify the recognition validation script that a search is about to be perfomed

        /// </summary>

        /// <param name="nConfidence">Indicates whether Capture user accepted data or rejected them</param>

        /// <param name="strImageFile">FileName of the image file for the character under comparison</param>

        /// <param name="nRegistrationHorizBMU">BMU Horizontal position for the first character of the frame to search in</param>

        /// <param name="nRegistrationVertBMU">BMU Horizontal position for the first character of the frame to search in</param>

        /// <param name="bSaveAndSkip">True if the search should be skipped, else false</param>

        /// <param name="strSearchText">Current search text</param>

        /// <param name="strValue">The value for the search to be executed.</param>

        public void TriggerRecognitionPreProcessing(ref int nConfidence, string strImageFile,
            ref int nRegistrationHorizBMU, ref int nRegistrationVertBMU, ref bool bSaveAndSkip,
            string strSearchText, ref string strValue)
        {
            try
            {
                if (m_oScriptObject != null)
                {
                    bool isManagedScriptObject = IsManagedApiObject(m_oScriptObject);
                    // Arguments are passed by position in the order the Raise method declares
                    // them. They are boxed copies, so results come back only through the returned
                    // PreRecognitionEventArgs.
                    object[] eventArgs = { nConfidence, strImageFile, nRegistrationHorizBMU,
                        nRegistrationVertBMU, bSaveAndSkip, strSearchText, strValue };
                    if (!isManagedScriptObject)
                    {
                        Galtarix.AscentCapture.Scripting.PreRecognitionEventArgs args =
                            (Galtarix.AscentCapture.Scripting.PreRecognitionEventArgs)InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.Scripting.RecognitionScript), m_oScriptObject,
                            "RaiseRecognitionPreProcessingEvent", eventArgs);
                        // Confidence, both registration positions, the skip flag and the value are
                        // copied to the ref parameters. The image file and search text are input
                        // only.
                        nConfidence = args.Confidence;
                        nRegistrationHorizBMU = args.RegistrationHorizBMU;
                        nRegistrationVertBMU = args.RegistrationVertBMU;
                        bSaveAndSkip = args.SaveAndSkip;
                        strValue = args.Value;
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.PreRecognitionEventArgs args =
                            (Galtarix.AscentCapture.NetScripting.PreRecognitionEventArgs)InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript), m_oScriptObject,
                            "RaiseRecognitionPreProcessingEvent", eventArgs);
                        nConfidence = args.Confidence;
                        nRegistrationHorizBMU = args.RegistrationHorizBMU;
                        nRegistrationVertBMU = args.RegistrationVertBMU;
                        bSaveAndSkip = args.SaveAndSkip;
                        strValue = args.Value;
                    }
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                RethrowExceptionWithPrefix(e);
            }
        }

        /// <summary>

        /// Notify the recognition validation script that a search is done

        /// </summary>

        /// <param name="nConfidence">Indicates whether Capture user accepted data or rejected them</param>

        /// <param name="strImageFile">FileName of the image file for the character under comparison</param>

        /// <param name="nRegistrationHorizBMU">BMU Horizontal position for the first character of the frame to search in</param>

        /// <param name="nRegistrationVertBMU">BMU Horizontal position for the first character of the frame to search in</param>

        /// <param name="strSearchText">Current search text</param>

        /// <param name="strValue">The value for the search results</param>

        public void TriggerRecognitionPostProcessing(ref int nConfidence, string strImageFile,
            ref int nRegistrationHorizBMU, ref int nRegistrationVertBMU, string strSearchText,
            ref string strValue)
        {
            try
            {
                if (m_oScriptObject != null)
                {
                    bool isManagedScriptObject = IsManagedApiObject(m_oScriptObject);
                    // Like TriggerRecognitionPreProcessing without a skip flag. Confidence, the
                    // two registration positions and the value are copied back from the returned
                    // PostRecognitionEventArgs.
                    object[] eventArgs = { nConfidence, strImageFile, nRegistrationHorizBMU,
                        nRegistrationVertBMU, strSearchText, strValue };
                    if (!isManagedScriptObject)
                    {
                        Galtarix.AscentCapture.Scripting.PostRecognitionEventArgs args =
                            (Galtarix.AscentCapture.Scripting.PostRecognitionEventArgs)InvokeScriptMethod(
                            typeof(Galtarix.AscentCapture.Scripting.RecognitionScript), m_oScriptObject,
                            "RaiseRecognitionPostProcessinggEvent", eventArgs);
                        nConfidence = args.Confidence;
                        nRegistrationHorizBMU = args.RegistrationHorizBMU;
                        nRegistrationVertBMU = args.RegistrationVertBMU;
                        strValue = args.Value;
                    }
                    else
                    {
                        Galtarix.AscentCapture.NetScripting.PostRecognitionEventArgs args =
                           (Galtarix.AscentCapture.NetScripting.PostRecognitionEventArgs)InvokeScriptMethod(
                           typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript), m_oScriptObject,
                           "RaiseRecognitionPostProcessinggEvent", eventArgs);
                        nConfidence = args.Confidence;
                        nRegistrationHorizBMU = args.RegistrationHorizBMU;
                        nRegistrationVertBMU = args.RegistrationVertBMU;
                        strValue = args.Value;
                    }
                }
            }
            catch (System.Reflection.TargetInvocationException e)
            {
                RethrowExceptionWithPrefix(e);
            }
        }

        /// <summary>

        /// Check whether the given script is managed (implemented in .net language) or not

        /// </summary>

        /// <param name="Assembly">The assembly file path</param>

        /// <returns></returns>

        public bool IsManagedScripting(string Assembly)
        {
            // IsNullOrWhiteSpace also covers null and empty. A blank path returns false without
            // touching the cache or loading anything.
            if (string.IsNullOrEmpty(Assembly) ||
                string.IsNullOrWhiteSpace(Assembly)) // this is to handle script type is none
            {
                return false;
            }

            bool bIsManaged = false;
            // The cache key is the string hash of the path, shared across instances. A hit returns
            // the stored answer without loading the assembly.
            if (sm_ManagedScriptingTypeCache.TryGetValue(Assembly.GetHashCode(), out bIsManaged))
            {
                return bIsManaged;
            }

            // Loading goes through LoadScriptAssembly, so a missing path falls back to the program
            // folder and a debugged script is read from its debug location. An assembly exporting
            // a class derived from any one of the four NetScripting bases counts as managed. One
            // exporting only Scripting classes, or none at all, counts as unmanaged.
            Assembly oScriptAssembly = LoadScriptAssembly(Assembly);
            Type[] oScriptTypes = oScriptAssembly.GetExportedTypes();
            foreach (Type oType in oScriptTypes)
            {
                if (oType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript)))
                {
                    bIsManaged = true;
                    break;
                }
                else if (oType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript)))
                {
                    bIsManaged = true;
                    break;
                }
                else if (oType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.FieldScript)))
                {
                    bIsManaged = true;
                    break;
                }
                else if (oType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript)))
                {
                    bIsManaged = true;
                    break;
                }
            }

            // Only the first result for a key is stored. TryGetValue above and this check are
            // separate steps, so two threads may both compute the answer.
            if (!sm_ManagedScriptingTypeCache.ContainsKey(Assembly.GetHashCode()))
            {
                sm_ManagedScriptingTypeCache[Assembly.GetHashCode()] = bIsManaged;
            }
            return bIsManaged;
        }

        #endregion

        #region Protected Operations

        /// <summary>

        /// Load an assembly taking into account debuggind mode

        /// </summary>

        /// <param name="strAssembly">The assembly file path</param>

        /// <returns></returns>

        protected Assembly LoadScriptAssembly(string strAssembly)
        {
            // Resolves the path to load and loads it with Assembly.LoadFile. Callers such as
            // AddCustomFieldScript and the script builders all go through here, so they share the
            // debug and fallback rules.
            string strActualAssemblyPath;
            string strDebugPath = "";
            if (IsScriptInDebugMode(strAssembly, ref strDebugPath))
            {
                string strAscentLocalScriptsFolder = GetLocalScriptsFolder();
                // Debug mode swaps the local scripts folder for the debug folder and keeps the
                // rest of the path. With local folder C:\L\Scripts and debug folder D:\Admin,
                // C:\L\Scripts\abcd1234\Proj\bin\P.dll becomes D:\Admin\abcd1234\Proj\bin\P.dll.
                // The +1 skips the separator after the folder name.
                strActualAssemblyPath = Path.Combine(strDebugPath, strAssembly.Substring(strAscentLocalScriptsFolder.Length + 1));

            }
            else
            {
                strActualAssemblyPath = strAssembly;
                // A path that does not exist is retried as the same file name in the program
                // folder. For example, X:\gone\P.dll becomes P.dll under AscentInfo.ExePath.
                // LoadFile throws if that file is missing as well.
                if (File.Exists(strActualAssemblyPath) == false)
                {
                    string strActualAssemblyName = System.IO.Path.GetFileName(strActualAssemblyPath);

                    strActualAssemblyPath = System.IO.Path.Combine(AscentInfo.ExePath, strActualAssemblyName);
                }
            }
            return Assembly.LoadFile(strActualAssemblyPath);
        }

        /// <summary>

        /// Try to detect if the script is being dubugged

        /// </summary>

        /// <param name="strAssembly">The assembly file path</param>

        /// <param name="strAssemblyDebugPath">The assembly debugging path</param>

        /// <returns></returns>

        /// 

        private bool IsScriptInDebugMode(string strAssembly, ref string strAssemblyDebugPath)
        {
            // Returns true only when a debugger is attached, the DTE automation ProgID is
            // registered, the script's solution file exists, and the environment holding that
            // solution reports mode 3. On true, strAssemblyDebugPath holds the scripts folder that
            // LoadScriptAssembly substitutes.
            bool bDebugMode = false;



            if (Debugger.IsAttached)
            {
                //if visual studio has not been installed and if IsAttached returns true, then it is testing tools that has 
                //replaced the debugger
                if (System.Type.GetTypeFromProgID("VisualStudio.DTE", false) == null)
                {
                    // This early return leaves strAssemblyDebugPath as the caller passed it;
                    // LoadScriptAssembly passes an empty string.
                    return false;
                }

                if (!string.IsNullOrEmpty(strAssembly))
                {
                    string strAdminScriptFolder = GetAdminScriptsFolder();
                    string strAscentLocalScriptsFolder = GetLocalScriptsFolder();
                    // The path is split by fixed offsets below the local scripts folder. The eight
                    // characters after the separator form the script id, and the segment from
                    // offset +10 up to the next backslash is the project folder. For
                    // C:\L\Scripts\abcd1234\Proj\bin\P.dll that gives abcd1234 and Proj. A shorter
                    // path, or one with no backslash after the project folder, makes Substring
                    // throw.
                    string strScriptGuid = strAssembly.Substring(strAscentLocalScriptsFolder.Length + 1, 8);
                    string strScriptFolder = strAssembly.Substring(strAscentLocalScriptsFolder.Length + 10);
                    strScriptFolder = strScriptFolder.Substring(0, strScriptFolder.IndexOf('\\'));
                    string strScriptSolution;
                    // A network admin folder is mirrored under the local AdminDB\Scripts folder,
                    // so the solution and debug path are taken from there. Otherwise they come
                    // from the admin folder itself. Either way the solution is expected at
                    // id\folder\folder.sln.
                    if (IsNetworkPath(strAdminScriptFolder))
                    {
                        strScriptSolution = Path.Combine(AscentInfo.LocalPath, String.Format("AdminDB\\Scripts\\{0}\\{1}\\{1}.sln",
                            strScriptGuid, strScriptFolder));
                        strAssemblyDebugPath = Path.Combine(AscentInfo.LocalPath, "AdminDB\\Scripts");
                    }
                    else
                    {
                        strScriptSolution = Path.Combine(strAdminScriptFolder, String.Format("{0}\\{1}\\{1}.sln",
                            strScriptGuid, strScriptFolder));
                        strAssemblyDebugPath = strAdminScriptFolder;
                    }

                    // Without the solution file the script is treated as not being debugged, even
                    // with a debugger attached.
                    if (File.Exists(strScriptSolution))
                    {
                        // GetObject with a file path returns the automation object for that
                        // solution. DTE, Debugger and CurrentMode are then read by late-bound
                        // property gets.
                        object dteObject = Interaction.GetObject(strScriptSolution, null);
                        if (dteObject != null)
                        {
                            object dte = dteObject.GetType().InvokeMember("DTE", BindingFlags.GetProperty, null, dteObject, null);
                            object debugger = dte.GetType().InvokeMember("Debugger", BindingFlags.GetProperty, null, dte, null);
                            int nDebugMode = (int)debugger.GetType().InvokeMember("CurrentMode", BindingFlags.GetProperty, null, debugger, null);
                            if (nDebugMode == 3) // 3: Running 
                            {
                                bDebugMode = true;
                            }
                            // The solution object is released once the mode has been read.
                            Marshal.ReleaseComObject(dteObject);
                            dteObject = null;
                        }
                    }
                }
            }
            // Any result other than debug mode empties the out path, so callers never see a
            // half-filled path.
            if (!bDebugMode)
            {
                strAssemblyDebugPath = string.Empty;
            }
            return bDebugMode;
        }

        /// <summary>
        /// Paths starting with two backslashes count as network paths. For other paths DriveInfo
        /// takes the drive from the path, so N:\Admin is a network path when N: is a mapped network
        /// drive. A path without a drive letter makes the DriveInfo constructor throw.
        /// </summary>
        public bool IsNetworkPath(string strPath)
        {
            bool bIsNetwork = false;

            if (strPath.StartsWith(@"\\"))
            {
                return true;
            }

            DriveInfo oDrive = new DriveInfo(strPath);
            if (oDrive.DriveType == System.IO.DriveType.Network)
            {
                bIsNetwork = true;
            }
            return bIsNetwork;
        }

        /// <summary>

        /// This method is only called by C#/Dotnet script when table row count is about to be changed.

        /// </summary>

        /// <param name="TableName"></param>

        public void TriggerTableRowCountChange(string TableName)
        {
            //hook to it so that script can manage to release its objects at appropriate time
            List<string> oIndextFieldNames = new List<string>();
            // Cache keys for table rows start with |Table|, as in |Items|2Amount. This prefix
            // selects every row of that table and no other table, because the closing bar keeps
            // Items from also matching Items2. Keys outside tables start with || and are never
            // selected.
            string sTableName = "|" + TableName + "|";
            foreach (string strKey in this.m_oIndexFieldsCache.Keys)
            {
                if (strKey.StartsWith(sTableName))
                {
                    oIndextFieldNames.Add(strKey);
                }
            }

            // Matching keys are gathered first and removed in a second pass. The next
            // GetIndexFieldObject call for a removed key reads the row again and caches a fresh
            // wrapper.
            foreach (var strKey in oIndextFieldNames)
            {
                IFieldWrapper obj;
                if (m_oIndexFieldsCache.TryRemove(strKey, out obj))
                {
                    // Removed wrappers are not disposed here. They are kept until
                    // ReleaseCOMObjects, so a wrapper the script may still hold for the old row
                    // count is not released under it. The list belongs to this instance.
                    m_oIndexFieldsCacheToBeDisposedLater.Add(obj);
                }
            }
        }

        /// <summary>

        /// Localize and check the Ascent Global Scripts folder

        /// </summary>

        /// <returns>Scripts folder path</returns>

        private string GetAdminScriptsFolder()
        {
            // Admin scripts live under AdminDB\Scripts on the server path. IsScriptInDebugMode
            // checks whether this folder is on the network.
            return System.IO.Path.Combine(AscentInfo.ServerPath, "AdminDB\\Scripts");
        }

        /// <summary>

        /// Localize and check the Ascent Local Scripts folder

        /// </summary>

        /// <returns>Scripts folder path</returns>

        private string GetLocalScriptsFolder()
        {
            // Local script assemblies are expected below this folder, followed by the
            // eight-character id and the project folder that IsScriptInDebugMode parses.
            return System.IO.Path.Combine(AscentInfo.LocalPath, "Scripts");
        }

        /// <summary>

        /// Load the specified assembly and create an instance of its DocumentValidationScript/FolderValidationScript derived objectL

        /// </summary>

        /// <param name="strAssembly">The assembly file path</param>

        /// <param name="oBaseType">It is either a DocumentValidationScript or FolderValidationScript typed object</param>

        /// <param name="oIndexFields">The index fields object</param>

        /// <param name="strUserID">User login</param>

        private object CreateValidationScriptObject(string strAssembly,
            Type oBaseType,
            Galtarix.AscentCaptureModule.IndexFields oIndexFields,
            ApplicationEnum eApplication,
            string strUserID)
        {
            // Only the first exported class derived from oBaseType is used, and the result is null
            // if there is none. The instance is built with the (bool, string, string) constructor
            // when the class has one, passing whether the application is Forlux, the user id and
            // the culture name. Otherwise the parameterless constructor is used, and those three
            // values are written into the base class fields afterwards.
            object oScriptObject = null;
            Assembly oAssembly = LoadScriptAssembly(strAssembly);
            Type[] oTypes = oAssembly.GetExportedTypes();
            foreach (Type oType in oTypes)
            {
                if (oType.IsSubclassOf(oBaseType))
                {
                    //first look for the new constructor that receives some information from scripting engine
                    bool bFound = false;
                    string strCultureInfoName = ((IAscentInfo)new AscentInfo()).CultureInfoName;
                    Type[] oConstructorArgumentTypes = new Type[] { typeof(bool), typeof(string), typeof(string) };
                    ConstructorInfo oConstructorInfo = oType.GetConstructor(oConstructorArgumentTypes);
                    if (oConstructorInfo != null)
                    {
                        object[] oConstructorArgumentValues = new object[] { eApplication == ApplicationEnum.Forlux, strUserID, strCultureInfoName };
                        oScriptObject = oConstructorInfo.Invoke(oConstructorArgumentValues);
                        bFound = true;
                    }
                    else
                    {
                        //try the parameterless constructor
                        oScriptObject = oAssembly.CreateInstance(oType.FullName);
                    }

                    // With several attributes the last one in the returned array decides. A class
                    // with none leaves m_bSuppressFieldEventsOnDocClose as it was.
                    Galtarix.AscentCapture.Scripting.SuppressFieldEventsOnDocCloseAttribute[] oSuppressAttributes =
                        (Galtarix.AscentCapture.Scripting.SuppressFieldEventsOnDocCloseAttribute[])oScriptObject.GetType().GetCustomAttributes(
                        typeof(Galtarix.AscentCapture.Scripting.SuppressFieldEventsOnDocCloseAttribute), false);
                    if (oSuppressAttributes.Length > 0)
                    {
                        Galtarix.AscentCapture.Scripting.SuppressFieldEventsOnDocCloseAttribute oSuppressAttribute =
                            oSuppressAttributes[oSuppressAttributes.Length - 1];
                        m_bSuppressFieldEventsOnDocClose = oSuppressAttribute.SuppressFieldEventsOnDocClose;
                    }

                    // Every instance field, public or not, whose type is exactly
                    // Scripting.FieldScript is a candidate variable. Fields declared with a
                    // derived FieldScript type are not wired here.
                    FieldInfo[] oFields = oScriptObject.GetType().GetFields(
                        BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
                    foreach (FieldInfo oField in oFields)
                    {
                        if (oField.FieldType == typeof(Galtarix.AscentCapture.Scripting.FieldScript))
                        {
                            object[] oAttributes = oField.GetCustomAttributes(
                                typeof(Galtarix.AscentCapture.Scripting.IndexFieldVariableAttribute), false);
                            // Only the first IndexFieldVariable attribute of a variable is used,
                            // because the loop breaks after it whether or not the named field
                            // exists. A missing field leaves the variable null and unmapped.
                            for (int i = 0; i < oAttributes.Length; i++)
                            {
                                Galtarix.AscentCapture.Scripting.IndexFieldVariableAttribute oVariableAttribute =
                                    (Galtarix.AscentCapture.Scripting.IndexFieldVariableAttribute)oAttributes[i];
                                Galtarix.AscentCaptureModule.IndexField oField2 = GetIndexFieldByName(oIndexFields, oVariableAttribute.Name);
                                if (oField2 == null)
                                {
                                    break;
                                }
                                else
                                {
                                    IFieldWrapper oIndexField = FieldWrapperFactory.Create(oField2);
                                    // A field type with a registered custom or default script gets
                                    // that object. If there is none, or it is not a
                                    // Scripting.FieldScript, a plain FieldScript is created and
                                    // given the field, application, user and locale through
                                    // reflection.
                                    object oCreatedScript = CreateFieldScriptWithDefault(oIndexField, eApplication, strUserID);
                                    Galtarix.AscentCapture.Scripting.FieldScript oScriptField = oCreatedScript as Galtarix.AscentCapture.Scripting.FieldScript;
                                    if (oScriptField == null)
                                    {
                                        oScriptField = new Galtarix.AscentCapture.Scripting.FieldScript();
                                        SetIndexField(oScriptField, oIndexField, oVariableAttribute.Name);
                                        SetApplicationField(oScriptField, typeof(Galtarix.AscentCapture.Scripting.FieldScript), eApplication);
                                        SetUserIDField(oScriptField, typeof(Galtarix.AscentCapture.Scripting.FieldScript), strUserID);
                                        SetLocaleNameField(oScriptField, typeof(Galtarix.AscentCapture.Scripting.FieldScript));
                                    }
                                    oField.SetValue(oScriptObject, oScriptField);
                                    // The map lets the Trigger methods find this variable by index
                                    // field name. Dictionary.Add throws when two variables name
                                    // the same field, or when the map still holds entries from a
                                    // script that has not been released.
                                    m_oMap_IndexFieldName_VariableName.Add(oVariableAttribute.Name, oScriptField);
                                    break;
                                }
                            }
                        }
                    }
                    // The values for the parameterless constructor are written after the variables
                    // are wired, because the other constructor already received them.
                    if (!bFound) // The created script instance is the old one, it doesn't have the anticipated constructor 
                    {
                        SetApplicationField(oScriptObject, oBaseType, eApplication);
                        SetUserIDField(oScriptObject, oBaseType, strUserID);
                        SetLocaleNameField(oScriptObject, oBaseType);
                    }
                    break;
                }
            }
            return oScriptObject;
        }

        /// <summary>

        /// Load the specified assembly and create an instance of its DocumentValidationScript/FolderValidationScript derived objectL
        /// for Service (.NET) validation script
        /// </summary>

        /// <param name="strAssembly">The assembly file path</param>

        /// <param name="oBaseType">It is either a DocumentValidationScript or FolderValidationScript typed object</param>

        /// <param name="oIndexFields">The index fields object</param>

        /// <param name="strUserID">User login</param>

        private object CreateValidationScriptObject(string strAssembly,
            Type oBaseType,
            Galtarix.Capture.CaptureModule.InteropServices.IIndexFields oIndexFields,
            ApplicationEnum eApplication,
            string strUserID)
        {
            // Same steps as the overload above, for the NetScripting family, working on the
            // interop IIndexFields collection.
            object oScriptObject = null;
            Assembly oAssembly = LoadScriptAssembly(strAssembly);
            Type[] oTypes = oAssembly.GetExportedTypes();
            foreach (Type oType in oTypes)
            {
                if (oType.IsSubclassOf(oBaseType))
                {
                    //first look for the new constructor that receives some information from scripting engine
                    bool bFound = false;
                    string strCultureInfoName = ((IAscentInfo)new AscentInfo()).CultureInfoName;
                    Type[] oConstructorArgumentTypes = new Type[] { typeof(bool), typeof(string), typeof(string) };
                    ConstructorInfo oConstructorInfo = oType.GetConstructor(oConstructorArgumentTypes);
                    if (oConstructorInfo != null)
                    {
                        object[] oConstructorArgumentValues = new object[] { eApplication == ApplicationEnum.Forlux, strUserID, strCultureInfoName };
                        oScriptObject = oConstructorInfo.Invoke(oConstructorArgumentValues);
                        bFound = true;
                    }
                    else
                    {
                        //try the parameterless constructor
                        oScriptObject = oAssembly.CreateInstance(oType.FullName);
                    }


                    Galtarix.AscentCapture.NetScripting.SuppressFieldEventsOnDocCloseAttribute[] oSuppressAttributes =
                        (Galtarix.AscentCapture.NetScripting.SuppressFieldEventsOnDocCloseAttribute[])oScriptObject.GetType().GetCustomAttributes(
                        typeof(Galtarix.AscentCapture.NetScripting.SuppressFieldEventsOnDocCloseAttribute), false);
                    if (oSuppressAttributes.Length > 0)
                    {
                        Galtarix.AscentCapture.NetScripting.SuppressFieldEventsOnDocCloseAttribute oSuppressAttribute =
                            oSuppressAttributes[oSuppressAttributes.Length - 1];
                        m_bSuppressFieldEventsOnDocClose = oSuppressAttribute.SuppressFieldEventsOnDocClose;
                    }

                    FieldInfo[] oFields = oScriptObject.GetType().GetFields(
                        BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
                    foreach (FieldInfo oField in oFields)
                    {
                        if (oField.FieldType == typeof(Galtarix.AscentCapture.NetScripting.FieldScript))
                        {
                            object[] oAttributes = oField.GetCustomAttributes(
                                typeof(Galtarix.AscentCapture.NetScripting.IndexFieldVariableAttribute), false);
                            for (int i = 0; i < oAttributes.Length; i++)
                            {
                                Galtarix.AscentCapture.NetScripting.IndexFieldVariableAttribute oVariableAttribute =
                                    (Galtarix.AscentCapture.NetScripting.IndexFieldVariableAttribute)oAttributes[i];
                                // Only an attribute whose type is exactly
                                // NetScripting.IndexFieldVariableAttribute, not a subclass, maps
                                // the variable.
                                if (oAttributes[i].GetType() == typeof(Galtarix.AscentCapture.NetScripting.IndexFieldVariableAttribute))
                                {
                                    // The type-name lookup doubles as an existence check. It
                                    // returns empty when the collection has no field of that name
                                    // or the lookup fails, and the variable is then left unmapped.
                                    if (string.IsNullOrEmpty(GetFieldTypeName(oIndexFields, oVariableAttribute.Name)))
                                    {
                                        break;
                                    }
                                    else
                                    {
                                        // The field is fetched through the collection indexer
                                        // again, and the wrapper keeps that object for the
                                        // variable.
                                        IFieldWrapper oIndexField = FieldWrapperFactory.Create(oIndexFields[oVariableAttribute.Name]);
                                        object oCreatedScript = CreateFieldScriptWithDefault(oIndexField, eApplication, strUserID);
                                        Galtarix.AscentCapture.NetScripting.FieldScript oScriptField = oCreatedScript as Galtarix.AscentCapture.NetScripting.FieldScript;
                                        if (oScriptField == null)
                                        {
                                            oScriptField = new Galtarix.AscentCapture.NetScripting.FieldScript();
                                            SetIndexField(oScriptField, oIndexField, oVariableAttribute.Name);
                                            SetApplicationField(oScriptField, typeof(Galtarix.AscentCapture.NetScripting.FieldScript), eApplication);
                                            SetUserIDField(oScriptField, typeof(Galtarix.AscentCapture.NetScripting.FieldScript), strUserID);
                                            SetLocaleNameField(oScriptField, typeof(Galtarix.AscentCapture.NetScripting.FieldScript));
                                        }
                                        oField.SetValue(oScriptObject, oScriptField);
                                        m_oMap_IndexFieldName_VariableName.Add(oVariableAttribute.Name, oScriptField);
                                        break;
                                    }
                                }

                            }
                        }
                    }
                    if (!bFound) // The created script instance is the old one, it doesn't have the anticipated constructor 
                    {
                        SetApplicationField(oScriptObject, oBaseType, eApplication);
                        SetUserIDField(oScriptObject, oBaseType, strUserID);
                        SetLocaleNameField(oScriptObject, oBaseType);
                    }
                    break;
                }
            }
            return oScriptObject;
        }


        /// <summary>

        /// Load the specified assembly and create an instance of its FieldScript derived object

        /// </summary>

        /// <param name="oIndexField">The indexfield objet</param>

        private object CreateFieldScriptObject(Assembly oAssembly, Type oBaseType, IFieldWrapper oIndexField, ApplicationEnum eApplication, string strUserID, string strPostfixName = "")
        {
            // Builds the first exported subclass of oBaseType from an already loaded assembly,
            // with the same constructor preference as the validation scripts. It stores the field
            // under the cache key for the field name plus strPostfixName, outside any table, and
            // returns null when the assembly has no such class.
            object oScriptObject = null;
            Type[] oTypes = oAssembly.GetExportedTypes();
            foreach (Type oType in oTypes)
            {
                if (oType.IsSubclassOf(oBaseType))
                {
                    //first look for the new constructor that receives some information from scripting engine
                    bool bFound = false;
                    string strCultureInfoName = ((IAscentInfo)new AscentInfo()).CultureInfoName;
                    Type[] oConstructorArgumentTypes = new Type[] { typeof(bool), typeof(string), typeof(string) };
                    ConstructorInfo oConstructorInfo = oType.GetConstructor(oConstructorArgumentTypes);
                    if (oConstructorInfo != null)
                    {
                        object[] oConstructorArgumentValues = new object[] { eApplication == ApplicationEnum.Forlux, strUserID, strCultureInfoName };
                        oScriptObject = oConstructorInfo.Invoke(oConstructorArgumentValues);
                        bFound = true;
                    }
                    else
                    {
                        // the created script instance is the old one, it doesn't have the anticipated constructor 
                        oScriptObject = oAssembly.CreateInstance(oType.FullName);
                    }
                    // The field is stored before the fallback values are set. For a field named
                    // Amount with the _defaultScript postfix, the cache key becomes
                    // ||Amount_defaultScript.
                    SetIndexField(oScriptObject, oIndexField, oIndexField.Name + strPostfixName);
                    if (!bFound) // The created script instance is the old one, it doesn't have the anticipated constructor 
                    {
                        SetApplicationField(oScriptObject, oBaseType, eApplication);
                        SetUserIDField(oScriptObject, oBaseType, strUserID);
                        SetLocaleNameField(oScriptObject, oBaseType);
                    }
                    break;
                }
            }
            return oScriptObject;
        }

        /// <summary>

        /// Load the specified assembly and create an instance of its RecognitionScript derived objectL
        /// </summary>

        /// <param name="strAssembly">The assembly file path</param>
        private object CreateRecognitionScriptObject(string strAssembly)
        {
            // Takes the first exported class derived from either RecognitionScript base and builds
            // it with its parameterless constructor only. No application, user or locale fields
            // are set, and the result is null when the assembly has no such class.
            object oScriptObject = null;
            Assembly oAssembly = LoadScriptAssembly(strAssembly);
            Type[] oTypes = oAssembly.GetExportedTypes();
            foreach (Type oType in oTypes)
            {
                if (oType.IsSubclassOf(typeof(Galtarix.AscentCapture.Scripting.RecognitionScript))
                     || oType.IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript)))
                {
                    oScriptObject = oAssembly.CreateInstance(oType.FullName);
                    break;
                }
            }
            return oScriptObject;
        }

        private bool IsManagedApiObject(object oScriptObject)
        {
            // True for an instance of any of the four NetScripting base classes or of a class
            // derived from one. Null and every Scripting-family object give false. The rest of the
            // class uses this to choose which family of types to work with.
            bool bResult = false;
            if (oScriptObject != null &&
                (oScriptObject is Galtarix.AscentCapture.NetScripting.DocumentValidationScript ||
                oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.DocumentValidationScript)) ||
                oScriptObject is Galtarix.AscentCapture.NetScripting.FolderValidationScript ||
                oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.FolderValidationScript)) ||
                oScriptObject is Galtarix.AscentCapture.NetScripting.FieldScript ||
                oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.FieldScript)) ||
                oScriptObject is Galtarix.AscentCapture.NetScripting.RecognitionScript ||
                oScriptObject.GetType().IsSubclassOf(typeof(Galtarix.AscentCapture.NetScripting.RecognitionScript))))
            {
                bResult = true;
            }
            return bResult;
        }

        private void SetApplicationField(object oScriptObject, Type oBaseType, ApplicationEnum eApplication)
        {
            // The field is found by type: the first non-public instance field of oBaseType whose
            // type is the ApplicationEnum of the object's family.
            FieldInfo oField;
            if (IsManagedApiObject(oScriptObject))
            {
                oField = GetFieldFromType(oBaseType, typeof(Galtarix.AscentCapture.NetScripting.ApplicationEnum));
            }
            else
            {
                oField = GetFieldFromType(oBaseType, typeof(Galtarix.AscentCapture.Scripting.ApplicationEnum));
            }
            // The managed scripts' enum is another type of the same values: converted, as Mono's
            // reflection does not convert one enum into another.
            oField.SetValue(oScriptObject, Enum.ToObject(oField.FieldType, eApplication));
        }

        private void SetUserIDField(object oScriptObject, Type oBaseType, string strUserID)
        {
            // The field is found by name among the non-public instance fields of oBaseType. If
            // that type does not declare m_strUserID, GetFieldFromName returns null and SetValue
            // throws.
            FieldInfo oField = GetFieldFromName(oBaseType, "m_strUserID");
            oField.SetValue(oScriptObject, strUserID);
        }

        private void SetLocaleNameField(object oScriptObject, Type oBaseType)
        {

            // The locale is the culture name that AscentInfo reports at the time of the call,
            // looked up by the same name-based reflection as the user id.
            string strLocaleName = ((IAscentInfo)new AscentInfo()).CultureInfoName;
            FieldInfo oField = GetFieldFromName(oBaseType, "m_strLocaleName");
            oField.SetValue(oScriptObject, strLocaleName);
        }

        /// <summary>

        /// Set the indexfield in the given field script object

        /// </summary>

        /// <param name="oScriptObject">It is supposed to be a FieldScript typed variable</param>

        /// <param name="oIndexField">The indexfield objet</param>

        private void SetIndexField(object oFieldScriptObject,
            IFieldWrapper oIndexField, string strIndexFieldName, string tableName = "", string rowNumber = "")
        {
            // Stores a field object in a FieldScript and keeps the wrapper cache in step. The
            // target is the first non-public instance field of the family's FieldScript base whose
            // type equals oIndexField.Type. The cache key comes from GetLookupIndexFieldName.
            Type oFieldScriptType;
            if (IsManagedApiObject(oFieldScriptObject))
            {
                oFieldScriptType = typeof(Galtarix.AscentCapture.NetScripting.FieldScript);
            }
            else
            {
                oFieldScriptType = typeof(Galtarix.AscentCapture.Scripting.FieldScript);
            }
            FieldInfo oField = GetFieldFromType(oFieldScriptType, oIndexField.Type);
            string lookupIndexFieldName = GetLookupIndexFieldName(strIndexFieldName, tableName, rowNumber);
            IFieldWrapper oCachedIndexField;
            if (m_oIndexFieldsCache.TryGetValue(lookupIndexFieldName, out oCachedIndexField))
            {
                // If the wrapper being replaced is also the one held in m_oIndexField,
                // m_oIndexField is moved to the new wrapper before the old one is disposed.
                if (oCachedIndexField == m_oIndexField) // cached wrapper is being used elsewhere (e.g. local variables)
                {
                    m_oIndexField = oIndexField;
                }

                if (oCachedIndexField != oIndexField)
                {
                    // A different wrapper under the same key is disposed on a thread-pool thread
                    // and removed. The same wrapper passed again is kept as it is.
                    ThreadPool.QueueUserWorkItem(x => ((IFieldWrapper)x).Dispose(), oCachedIndexField);
                    m_oIndexFieldsCache.TryRemove(lookupIndexFieldName, out oCachedIndexField);
                }
            }
            // After that removal the key is free unless this same wrapper was already stored, so
            // the wrapper is added only once.
            if (!m_oIndexFieldsCache.ContainsKey(lookupIndexFieldName))
            {
                m_oIndexFieldsCache.TryAdd(lookupIndexFieldName, oIndexField);
            }

            oField.SetValue(oFieldScriptObject, oIndexField.Field); //if oField is null, this implies  doc type is not finished
        }

        private string GetLookupIndexFieldName(string strIndexFieldName, string tableName, string rowNumber)
        {
            // Builds cache keys as |table|row followed directly by the field name. Amount in row 2
            // of Items gives |Items|2Amount, and Amount outside a table gives ||Amount.
            // GetIndexFieldObject and TriggerTableRowCountChange build or match the same shape.
            return "|" + tableName + "|" + rowNumber + strIndexFieldName;
        }

        private string GetFieldTypeName(Galtarix.AscentCaptureModule.IndexFields oIndexFields, string strIndexFieldName)
        {
            // Returns the field's TypeName, or empty when the collection has no field of that
            // name. A COM field object is released by the IndexFieldWrapper once the name has been
            // read.
            string strTypeName = string.Empty;
            Galtarix.AscentCaptureModule.IndexField oField = GetIndexFieldByName(oIndexFields, strIndexFieldName);
            if (oField != null)
            {
                if (Marshal.IsComObject(oField))
                {
                    using (new IndexFieldWrapper(oField))
                    {
                        strTypeName = oField.TypeName;
                    }
                }
                else
                {
                    strTypeName = oField.TypeName;
                }
            }
            return strTypeName;
        }

        private string GetFieldTypeName(Galtarix.Capture.CaptureModule.InteropServices.IIndexFields oIndexFields, string strIndexFieldName)
        {
            string strTypeName = string.Empty;
            // Any exception from the indexer or from the TypeName read leaves the result empty,
            // which CreateValidationScriptObject reads as a missing field.
            try
            {
                Galtarix.Capture.CaptureModule.InteropServices.IIndexField oField = oIndexFields[strIndexFieldName];
                if (oField != null)
                {
                    using (new ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IIndexField>(oField))
                    {
                        strTypeName = oField.TypeName;
                    }
                }
            }
            catch
            {
            }
            return strTypeName;
        }


        private Galtarix.AscentCaptureModule.IndexField GetIndexFieldByName(Galtarix.AscentCaptureModule.IndexFields oIndexFields, string strIndexFieldName)
        {
            // Turns an exception from the indexer into null, so callers treat an unknown name as a
            // missing field.
            Galtarix.AscentCaptureModule.IndexField oField = null;
            try
            {
                oField = oIndexFields[strIndexFieldName];
            }
            catch (Exception)
            {
                oField = null;
            }


            return oField;
        }




        /// <summary>

        /// Find the variable the property that is a FieldScript object and has the same name as the field name

        /// </summary>

        /// <param name="strIndexFieldName">Name of the field being currently manipulated</param>

        /// <returns>The FieldScript derived object</returns>

        private object FindIndexFieldVariable(string strIndexFieldName)
        {
            // Looks in the map filled while the validation script was created. The lookup is
            // case-sensitive and returns null for unmapped names.
            if (m_oMap_IndexFieldName_VariableName.ContainsKey(strIndexFieldName))
            {
                return m_oMap_IndexFieldName_VariableName[strIndexFieldName];
            }
            return null;
        }

        /// <summary>

        /// Add an index field handler

        /// </summary>

        /// <param name="strIndexFieldName">Name of the index field</param>

        /// <param name="oIndexFieldVariable">The FieldScript derived script variable</param>

        /// <param name="oScriptObject">The DocumentValidationScript/FolderValidationScript script object</param>

        /// <param name="oFieldInfo">The Script field object (ie m_oFieldDocumentType)</param>

        private void OverrideIndexFieldEventHandler(string strIndexFieldName,
            object oIndexFieldVariable,
            object oScriptObject,
            FieldInfo oFieldInfo)
        {
            // Looks for a method on the validation script named field_slot. The field name goes
            // through ReplaceNonAlphanumericCharacters, and the slot is the name of the
            // FieldScript field that holds the handler. An exact-case match is tried first, then a
            // case-insensitive scan. With no match the variable's handlers stay as they are.
            Type oScriptType = oScriptObject.GetType();
            bool bIsManagedApiObject = IsManagedApiObject(oScriptObject);
            string strMethodName = string.Format("{0}_{1}",
                ScriptGeneratorBase.ReplaceNonAlphanumericCharacters(strIndexFieldName), oFieldInfo.Name);
            MethodInfo oMethodInfo = oScriptType.GetMethod(strMethodName,
                BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
            if (oMethodInfo == null)
            {
                MethodInfo[] methods = oScriptType.GetMethods(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
                foreach (var item in methods)
                {
                    if (item.Name.ToLower().Equals(strMethodName.ToLower()))
                    {
                        oMethodInfo = item;
                        break;
                    }
                }
            }
            if (oMethodInfo != null)
            {
                Type oStaticEventType = bIsManagedApiObject ?
                     typeof(Galtarix.AscentCapture.NetScripting.FieldScript) :
                typeof(Galtarix.AscentCapture.Scripting.FieldScript);
                // The event on the variable has the same name as the handler field. The found
                // method is bound to the validation script instance as a delegate of that event's
                // handler type, and a method with a different signature makes CreateDelegate
                // throw.
                EventInfo minfo = oIndexFieldVariable.GetType().GetEvent(oFieldInfo.Name, BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
                Delegate deli = Delegate.CreateDelegate(minfo.EventHandlerType, oScriptObject, oMethodInfo);
                string strStaticMethodName = "";
                // The handler type selects which non-public Override...EventHandler method of the
                // FieldScript base receives the delegate.
                if (oFieldInfo.FieldType == typeof(Galtarix.AscentCapture.Scripting.FormatFieldEventHandler) ||
                       oFieldInfo.FieldType == typeof(Galtarix.AscentCapture.NetScripting.FormatFieldEventHandler))
                {
                    strStaticMethodName = "OverrideFieldFormattingEventHandler";
                }
                else if (oFieldInfo.FieldType == typeof(Galtarix.AscentCapture.Scripting.PostFieldEventHandler) ||
                     oFieldInfo.FieldType == typeof(Galtarix.AscentCapture.NetScripting.PostFieldEventHandler))
                {
                    strStaticMethodName = "OverrideFieldPostProcessingEventHandler";
                }
                else if (oFieldInfo.FieldType == typeof(Galtarix.AscentCapture.Scripting.PreFieldEventHandler) ||
                    oFieldInfo.FieldType == typeof(Galtarix.AscentCapture.NetScripting.PreFieldEventHandler))
                {
                    strStaticMethodName = "OverrideFieldPreProcessingEventHandler";
                }

                MethodInfo oStaticMethod = oStaticEventType.GetMethod(strStaticMethodName,
                     BindingFlags.Instance | BindingFlags.NonPublic);
                // The delegate is handed to the variable itself, so only this field's events are
                // affected.
                oStaticMethod.Invoke(oIndexFieldVariable, new object[] { deli });
            }
        }

        // note: it expects the field is always in the table
        private IFieldWrapper GetIndexFieldObject(object oScriptObject, string strIndexFieldName, string strTableName, long lRowNumber)
        {
            // Resolves the field wrapper a name refers to. A cached wrapper is used when there is
            // one, and otherwise the field value is read from the script object by type. For a
            // table name the row's own field is then fetched and, when found, stored into the
            // variable and the cache through SetIndexField. Returns null when nothing is loaded or
            // no variable is mapped to the name.
            IFieldWrapper oRetIndexFieldObj = null;
            if (m_oDocument != null || m_oFolder != null || m_oIndexField != null)
            {
                object oLocalScriptObject = null;
                // In field-script mode the loaded script holds the field. Otherwise the holder is
                // the variable mapped to the name.
                if (m_oIndexField != null)
                {
                    oLocalScriptObject = m_oScriptObject;
                }
                else
                {
                    oLocalScriptObject = FindIndexFieldVariable(strIndexFieldName);
                }
                if (oLocalScriptObject != null)
                {
                    // The family is taken from the validation script passed in, which every caller
                    // sets to m_oScriptObject.
                    bool bIsManagedApiObject = IsManagedApiObject(oScriptObject);
                    if (strTableName == "")
                    {
                        oRetIndexFieldObj = FindCachedIndexField("||" + strIndexFieldName); // no table prefix
                    }
                    else
                    {
                        oRetIndexFieldObj = FindCachedIndexField("|" + strTableName + "|" + lRowNumber + strIndexFieldName);
                    }

                    if (oRetIndexFieldObj == null)
                    {
                        Type oFieldScriptType;
                        if (bIsManagedApiObject)
                        {
                            oFieldScriptType = typeof(Galtarix.AscentCapture.NetScripting.FieldScript);
                        }
                        else
                        {
                            oFieldScriptType = typeof(Galtarix.AscentCapture.Scripting.FieldScript);
                        }

                        // The field to read is looked up by type: IndexField, or IIndexField when
                        // managed, when a validation script holds variables, and otherwise the
                        // type of m_oIndexField. BatchField or IBatchField is tried when the base
                        // has no field of the first type.
                        FieldInfo oField = GetFieldFromType(oFieldScriptType, m_oIndexField == null ?
                            (bIsManagedApiObject? typeof(Galtarix.Capture.CaptureModule.InteropServices.IIndexField) : typeof(Galtarix.AscentCaptureModule.IndexField)) :
                            m_oIndexField.Type);
                        if (oField == null) // Could be a subscript...
                        {
                            oField = GetFieldFromType(oFieldScriptType, m_oIndexField == null ?
                                (bIsManagedApiObject ? typeof(Galtarix.Capture.CaptureModule.InteropServices.IBatchField) : typeof(Galtarix.AscentCaptureModule.BatchField)) :
                                 m_oIndexField.Type);
                        }
                        if (!bIsManagedApiObject)
                        {
                            if (oField.FieldType == typeof(Galtarix.AscentCaptureModule.IndexField)) // normal index field
                            {
                                oRetIndexFieldObj = new IndexFieldWrapper((Galtarix.AscentCaptureModule.IndexField)oField.GetValue(oLocalScriptObject));
                            }
                            else if (oField.FieldType == typeof(Galtarix.AscentCaptureModule.BatchField)) // subScript...
                            {
                                oRetIndexFieldObj = new BatchFieldWrapper((Galtarix.AscentCaptureModule.BatchField)oField.GetValue(oLocalScriptObject));
                            }
                        }
                        else
                        {
                            // In the managed family any field type other than IBatchField is
                            // wrapped as an index field.
                            if (oField.FieldType == typeof(Galtarix.Capture.CaptureModule.InteropServices.IBatchField)) // normal index field
                            {
                                oRetIndexFieldObj = new ManagedBatchFieldWrapper((Galtarix.Capture.CaptureModule.InteropServices.IBatchField)oField.GetValue(oLocalScriptObject));
                            }
                            else
                            {
                                oRetIndexFieldObj = new ManagedIndexFieldWrapper((Galtarix.Capture.CaptureModule.InteropServices.IIndexField)oField.GetValue(oLocalScriptObject));
                            }
                        }
                    }

                    if (!string.IsNullOrEmpty(strTableName))
                    {
                        bool bSetField = false;
                        if (!bIsManagedApiObject)
                        {
                            // Unmanaged rows are reached through Table, TableRows, the row at
                            // lRowNumber and its IndexFields, and each intermediate COM object is
                            // released on leaving its using block. If the row or field is missing,
                            // the catch keeps the wrapper found above and nothing is re-cached.
                            Galtarix.AscentCaptureModule.Table oTable = ((IndexFieldWrapper)oRetIndexFieldObj).Table;
                            using (new ComDisposer(Marshal.IsComObject(oTable) ? oTable : null))
                            {
                                Galtarix.AscentCaptureModule.TableRows oTableRows = oTable.TableRows;
                                using (new ComDisposer(Marshal.IsComObject(oTableRows) ? oTableRows : null))
                                {
                                    try
                                    {
                                        Galtarix.AscentCaptureModule.TableRow oTableRow = oTableRows[Convert.ToInt32(lRowNumber)];
                                        using (new ComDisposer(Marshal.IsComObject(oTableRow) ? oTableRow : null))
                                        {
                                            Galtarix.AscentCaptureModule.IndexFields oIndexFields = oTableRow.IndexFields;
                                            using (new ComDisposer(Marshal.IsComObject(oIndexFields) ? oIndexFields : null))
                                            {
                                                Galtarix.AscentCaptureModule.IndexField oIndexField = oIndexFields[strIndexFieldName];
                                                bSetField = true;
                                                oRetIndexFieldObj = new IndexFieldWrapper(oIndexField);
                                            }
                                        }
                                    }
                                    catch
                                    {
                                        // Specified row or index field is not available
                                    }
                                }
                            }
                        }
                        else 
                        {
                            // The managed path checks the row-specific key first and reuses that
                            // wrapper without touching the table.
                            string lookupName = GetLookupIndexFieldName(strIndexFieldName, strTableName, lRowNumber.ToString());
                            IFieldWrapper oCachedIndexField;
                            if (m_oIndexFieldsCache.TryGetValue(lookupName, out oCachedIndexField))
                            {
                                bSetField = true;
                                oRetIndexFieldObj = oCachedIndexField;
                            }
                            else
                            {
                                using (var oTable = new ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.Table>(((ManagedIndexFieldWrapper)oRetIndexFieldObj).Table))
                                {
                                    Galtarix.Capture.CaptureModule.InteropServices.TableRows oTableRows = (Galtarix.Capture.CaptureModule.InteropServices.TableRows)oTable.WrappedObject.TableRows;

                                    using (var oTableRowsWrapper = new ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.TableRows>(oTableRows))
                                    {
                                        try
                                        {
                                            Galtarix.Capture.CaptureModule.InteropServices.TableRow oTableRow =
                                               (Galtarix.Capture.CaptureModule.InteropServices.TableRow)oTableRowsWrapper.WrappedObject[Convert.ToInt32(lRowNumber)];
                                            using (new ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.TableRow>(oTableRow))
                                            {
                                                Galtarix.Capture.CaptureModule.InteropServices.IndexFields oIndexFields = (Galtarix.Capture.CaptureModule.InteropServices.IndexFields)oTableRow.IndexFields;
                                                using (new ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IndexFields>(oIndexFields))
                                                {
                                                    try
                                                    {
                                                        Galtarix.Capture.CaptureModule.InteropServices.IndexField oIndexField = (Galtarix.Capture.CaptureModule.InteropServices.IndexField)oIndexFields[strIndexFieldName];
                                                        bSetField = true;
                                                        oRetIndexFieldObj = new ManagedIndexFieldWrapper(oIndexField);
                                                    }
                                                    catch (System.Runtime.InteropServices.COMException)
                                                    {
                                                        // Index field does not exist for the specified row
                                                        throw;
                                                    }
                                                }
                                            }
                                        }
                                        catch (COMException)
                                        {
                                            // Specified row is out of bounds
                                        }
                                        // The row collection's own Dispose is called here, in
                                        // addition to the wrapper's disposal at the end of its
                                        // using block.
                                        oTableRowsWrapper.WrappedObject.Dispose();
                                    }
                                }
                            }
                        }

                        // Re-caching under the row key makes the next call for the same row a
                        // cache hit, and leaves the variable pointing at that row's field.
                        if (bSetField)
                        {
                            SetIndexField(oLocalScriptObject, oRetIndexFieldObj, strIndexFieldName, strTableName, lRowNumber.ToString());
                        }
                    }
                }
            }
            return oRetIndexFieldObj;
        }

        private IFieldWrapper FindCachedIndexField(string strIndexFieldName)
        {
            IFieldWrapper oValue;
            // TryGetValue leaves the out value null on a miss, so null means the key is not
            // cached.
            m_oIndexFieldsCache.TryGetValue(strIndexFieldName, out oValue);
            return oValue;
        }

        private FieldInfo GetFieldFromType(Type oObjectType, Type oFieldType)
        {
            // Matches the declared type exactly, so a field of a derived or interface-implementing
            // type is not found. Returns the first match in reflection order, or null.
            FieldInfo oField = null;
            FieldInfo[] oFields = oObjectType.GetFields(BindingFlags.Instance | BindingFlags.NonPublic);
            foreach (FieldInfo oFieldItem in oFields)
            {
                if (oFieldItem.FieldType == oFieldType)
                {
                    oField = oFieldItem;
                    break;
                }
            }
            return oField;
        }

        private FieldInfo GetFieldFromName(Type oObjectType, string strName)
        {
            // Case-sensitive name match among non-public instance fields. Returns null when the
            // name is absent, and the callers' SetValue then throws a NullReferenceException.
            FieldInfo oField = null;
            FieldInfo[] oFields = oObjectType.GetFields(BindingFlags.Instance | BindingFlags.NonPublic);
            foreach (FieldInfo oFieldItem in oFields)
            {
                if (oFieldItem.Name == strName)
                {
                    oField = oFieldItem;
                    break;
                }
            }
            return oField;
        }

        /// <summary>

        /// Call automatically a method script. Used when callbacks (events) are not implemented in the script.

        /// For example if OnBatchLoading is not implemented, it should be called automatically just to

        /// let the FieldScript derived objects be set up for subsequent processing

        /// </summary>

        /// <param name="strMethodName"></param>

        /// <param name="oParams"></param>

        /// <returns>The return value of the method, if any</returns>

        protected object InvokeScriptMethod(Type oType, object oObject, string strMethodName, object[] oParams)
        {
            // The method is looked up on oType, the script base class, rather than on the object's
            // own type, and it must be a non-public instance method. A missing method raises a
            // plain Exception, which the Trigger methods do not catch because they handle only
            // TargetInvocationException.
            MethodInfo oMethod = oType.GetMethod(strMethodName, BindingFlags.Instance | BindingFlags.NonPublic);
            if (oMethod == null)
            {
                throw new System.Exception(string.Format("Method '{0}' not found", strMethodName));
            }
            // Exceptions thrown by the script itself arrive wrapped in TargetInvocationException,
            // which is what the callers catch.
            return oMethod.Invoke(oObject, oParams);
        }

        private bool HandleFieldException(System.Reflection.TargetInvocationException oEx,
            ref string strValidationErrorMessage, ref string strActiveIndexField)
        {
            // Turns a ValidationErrorException of either family into its message and the name of
            // the field it points to, empty when none, and returns false. Every other inner
            // exception goes to RethrowExceptionWithPrefix, which always throws. A value is
            // therefore returned only for validation errors, and that value is false.
            bool bReturn = true;
            if (oEx.InnerException is Galtarix.AscentCapture.Scripting.ValidationErrorException)
            {
                Galtarix.AscentCapture.Scripting.ValidationErrorException oScriptException =
                    (Galtarix.AscentCapture.Scripting.ValidationErrorException)oEx.InnerException;
                Galtarix.AscentCaptureModule.IndexField oIndexField = oScriptException.ActiveField;
                strValidationErrorMessage = oScriptException.Message;
                strActiveIndexField = oIndexField != null ?
                    ((Galtarix.AscentCaptureModule._IndexField)oIndexField).Name : "";
                bReturn = false;
            }
            else if (oEx.InnerException is Galtarix.AscentCapture.NetScripting.ValidationErrorException)
            {
                Galtarix.AscentCapture.NetScripting.ValidationErrorException oScriptException =
                    (Galtarix.AscentCapture.NetScripting.ValidationErrorException)oEx.InnerException;
                Galtarix.Capture.CaptureModule.InteropServices.IIndexField oIndexField = oScriptException.ActiveField;
                strValidationErrorMessage = oScriptException.Message;
                strActiveIndexField = oIndexField != null ?
                    ((Galtarix.Capture.CaptureModule.InteropServices.IIndexField)oIndexField).Name : "";
                bReturn = false;
            }
            else
            {
                RethrowExceptionWithPrefix(oEx);
            }
            return bReturn;
        }

        private void RethrowExceptionWithPrefix(Exception oEx)
        {
            Exception oNewEx;
            if ((oEx.InnerException is Galtarix.AscentCapture.Scripting.RejectAndSkipDocumentException)
                || (oEx.InnerException is Galtarix.AscentCapture.NetScripting.RejectAndSkipDocumentException))// Use the constant value when scripting returns SblRejectDocument (reject folder or document)
            {
                // Reject-and-skip gives the HRESULT abs(-4) + 0x80040200 = 0x80040204. A fatal
                // error below gives abs(-1) + 0x80040200 = 0x80040201. Both carry the script's
                // message as a COMException for COM callers.
                var hr = System.Math.Abs((int)ScriptResult.SblRejectDocument);
                hr += unchecked((int)0x80040200);                               // user defined error range (vbObjectError + 512)
                oNewEx = new System.Runtime.InteropServices.COMException(oEx.InnerException.Message, hr);
            }
            else if (oEx.InnerException is Galtarix.AscentCapture.Scripting.FatalErrorException
                || oEx.InnerException is Galtarix.AscentCapture.NetScripting.FatalErrorException)
            {
                var hr = System.Math.Abs((int)ScriptResult.SblFatalError);
                hr += unchecked((int)0x80040200);                               // user defined error range (vbObjectError + 512)
                oNewEx = new System.Runtime.InteropServices.COMException(oEx.InnerException.Message, hr);
            }
            else
            {
                // Any other script exception becomes a plain Exception whose message is prefixed
                // with the script path, for example [ C:\L\Scripts\abcd1234\Proj\bin\P.dll ] Value
                // required.
                oNewEx = new Exception(string.Format("[ {0} ] {1}", m_stScriptAssembly, oEx.InnerException.Message));
            }
            throw oNewEx;
        }



        private IndexFieldTableInfo ParseTableInfo(string strName)
        {
            IndexFieldTableInfo oInfo = new IndexFieldTableInfo();
            // Splits on the two-character separator of a tab followed by #. Exactly three parts
            // give field, table and row: Amount<tab>#Items<tab>#2 gives Amount, Items and 2, and
            // Amount<tab>#Items<tab>#x falls back to row 1. Any other count keeps only the first
            // part, with no table and row 1.
            string[] arrNames = strName.Split(new string[] { "\t#" }, StringSplitOptions.None);
            oInfo.FieldName = arrNames[0];
            oInfo.TableName = string.Empty;
            oInfo.RowNumber = 1;
            if (arrNames.Length == 3)
            {
                oInfo.TableName = arrNames[1];
                if (!long.TryParse(arrNames[2], out oInfo.RowNumber))
                {
                    oInfo.RowNumber = 1;
                }
            }
            return oInfo;
        }

        /// <summary>
        /// Releases everything a Load call set up, in this order: the managed-type cache entry for
        /// this script's path, all cached field wrappers including those deferred by
        /// TriggerTableRowCountChange, then the field, document, folder and batch wrappers. The
        /// path, the cache and the script object are reset only when a script object exists. The
        /// custom assemblies in m_oAssemblies are kept.
        /// </summary>
        void ReleaseCOMObjects()
        {
            if (m_oScriptObject != null)
            {
                bool obj;
                if (sm_ManagedScriptingTypeCache.ContainsKey(m_stScriptAssembly.GetHashCode()))
                {
                    sm_ManagedScriptingTypeCache.TryRemove(m_stScriptAssembly.GetHashCode(), out obj);
                }

                m_stScriptAssembly = string.Empty;

                // The cached wrappers are disposed before the dictionary is cleared, so no entry
                // remains that points at a released wrapper.
                foreach (IFieldWrapper item in m_oIndexFieldsCache.Values)
                {
                    item.Dispose();
                }
                m_oIndexFieldsCache.Clear();

                foreach (IFieldWrapper item in m_oIndexFieldsCacheToBeDisposedLater)
                {
                    item.Dispose();
                }

                m_oIndexFieldsCacheToBeDisposedLater.Clear();
                m_oScriptObject = null;
            }
            if (m_oIndexField != null)
            {
                // Each empty using block just calls Dispose on the wrapper before the reference is
                // dropped.
                using (m_oIndexField)
                {
                }
                m_oIndexField = null;
            }
            if (m_oDocument != null)
            {
                using (m_oDocument)
                {
                }
                m_oDocument = null;
            }
            if (m_oFolder != null)
            {
                using (m_oFolder)
                {
                }
                m_oFolder = null;
            }
            if (m_oBatch != null)
            {
                using (m_oBatch)
                {
                }
                m_oBatch = null;
            }

            // Clearing the map makes FindIndexFieldVariable return null until a validation script
            // is created again, and it lets the next creation add the same names without a
            // duplicate-key error.
            m_oMap_IndexFieldName_VariableName.Clear();
            m_eActiveScriptKind = ValidationSriptKind.UnknownValidationScript;
        }

        public void Dispose()
        {
            // Runs its steps only once. ReleaseCOMObjects empties the script path only when a
            // script object existed, so the check below removes the cache entry for a path whose
            // script object was never created.
            if (!m_bDispose)
            {
                ReleaseCOMObjects();
                if (!string.IsNullOrEmpty(m_stScriptAssembly))
                {
                    bool obj;
                    sm_ManagedScriptingTypeCache.TryRemove(m_stScriptAssembly.GetHashCode(), out obj);
                    m_stScriptAssembly = string.Empty;
                }
                // Clearing the table drops the references to the custom field script assemblies.
                // Assemblies already loaded stay loaded in the process.
                if (m_oAssemblies.Count > 0)
                {
                    m_oAssemblies.Clear();
                }
                m_bDispose = true;
            }
        }

        #endregion	
    }
}
