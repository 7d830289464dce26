/*
 * Puts scripting objects from two capture object models behind the shared IBatchWrapper,
 * IDocumentWrapper, IFieldWrapper and IFolderWrapper interfaces, and chooses the C# template name
 * and namespace imports for generated scripts. Each factory tests the incoming object against the
 * AscentCaptureModule COM type first and the InteropServices interface second, then returns the
 * matching wrapper or null. COM-type wrappers read properties through the underscore interfaces
 * and call Marshal.ReleaseComObject on Dispose. Managed wrappers mark the API object
 * non-disposable when built, then mark it disposable again just before an ApiObjectWrapper
 * disposes it. CSharpLanguageUtility probes installed versions from newest to oldest.
 */
using System;
using System.Runtime.InteropServices;

using Galtarix.Capture.CaptureModule;

namespace Galtarix.AscentCapture.Scripting.NetScript
{
    #region IBatchWrapper implementations

    /// <summary>
    /// Returns null for any other object, including null, because the is test is false for null.
    /// </summary>
    internal class BatchWrapperFactory
    {
        internal static IBatchWrapper Create(object oBatch)
        {
            // The COM class is tested first, so an object that satisfies both tests gets the COM
            // wrapper.
            if ( oBatch is Galtarix.AscentCaptureModule.Batch )
            {
                return new BatchWrapper((Galtarix.AscentCaptureModule.Batch) oBatch);
            }
            if( oBatch is Galtarix.Capture.CaptureModule.InteropServices.IBatch )
            {
                return new ManagedBatchWrapper((Galtarix.Capture.CaptureModule.InteropServices.IBatch) oBatch);
            }
            return null;
        }
    }

    /// <summary>
    /// Once built, the wrapper owns the COM batch, and Dispose releases it. After disposal the
    /// object returned by Batch should not be used.
    /// </summary>
    internal class BatchWrapper : IBatchWrapper, IDisposable
    {
        private Galtarix.AscentCaptureModule.Batch m_oBatch = null;
        private bool m_bDisposed = false;

        internal BatchWrapper(Galtarix.AscentCaptureModule.Batch oBatch)
        {
            m_oBatch = oBatch;
        }

        #region Galtarix.AscentCapture.Scripting.NetScript.IBatchWrapper Members

        public object Batch
        {
            get
            {
                // Returns the stored reference itself; callers share the same object that Dispose
                // releases.
                return m_oBatch;
            }
        }

        public Type Type
        {
            get
            {
                // Paired with IsManagedScripting returning false, this lets callers tell which
                // object model the Batch value belongs to.
                return typeof( Galtarix.AscentCaptureModule.Batch );
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IDispose methods

        /// <summary>
        /// The flag makes a second Dispose call do nothing.
        /// </summary>
        public void Dispose()
        {
            if ( !m_bDisposed )
            {
                Dispose( true );
                System.GC.SuppressFinalize( this );
            }
        }

        /// <summary>
        /// The bDisposing argument is never read; both paths release the object the same way.
        /// </summary>
        protected void Dispose( bool bDisposing )
        {
            if ( !m_bDisposed )
            {
                // ReleaseComObject lowers the runtime callable wrapper's reference count. When
                // that count reaches zero, any other managed reference to the same batch can no
                // longer reach the COM object.
                System.Runtime.InteropServices.Marshal.ReleaseComObject( m_oBatch );
                m_bDisposed = true;
            }
        }
        #endregion
    }

    /// <summary>
    /// Wraps the InteropServices batch; its disposal goes through ApiObjectWrapper instead of
    /// ReleaseComObject.
    /// </summary>
    internal class ManagedBatchWrapper : IBatchWrapper, IDisposable
    {
        private Galtarix.Capture.CaptureModule.InteropServices.IBatch m_oBatch = null;
        private bool m_bDisposed = false;

        internal ManagedBatchWrapper( Galtarix.Capture.CaptureModule.InteropServices.IBatch oBatch )
        {
            // SetObjectDisposable here is the reflection-based extension method defined below. It
            // does nothing for a null batch or for an object that has no such non-public method.
            m_oBatch = oBatch;
            // The batch retrieved from NetScript must not be disposable because the ApiObjectWrapper in Dispose will destroy the API object if it is disposable.
            m_oBatch.SetObjectDisposable(false);
        }

        #region Galtarix.AscentCapture.Scripting.NetScript.IBatchWrapper Members

        public object Batch
        {
            get
            {
                return m_oBatch;
            }
        }

        public Type Type
        {
            get
            {
                return typeof( Galtarix.Capture.CaptureModule.InteropServices.IBatch );
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if ( !m_bDisposed )
            {
                Dispose( true );
                System.GC.SuppressFinalize( this );
            }
        }

        protected void Dispose( bool bDisposing )
        {
            // The flag is set to true first, so that the ApiObjectWrapper created next acts on an
            // object that is disposable again.
            if ( !m_bDisposed )
            {
                // Allow the ApiObjectWrapper to delete the API object when we are finished with it.
                m_oBatch.SetObjectDisposable(true);
                // The empty using block constructs the ApiObjectWrapper and disposes it at once;
                // all of the work happens in that Dispose.
                using( Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IBatch> apiObjectWrapper = new Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IBatch>(m_oBatch) )
                {
                }
                // Set only after the wrapper's disposal returns; if that throws, a later Dispose
                // call tries again.
                m_bDisposed = true;
            }
        }

        #endregion
    }

    #endregion

    #region Microsoft C# code scripts language utility

    /// <summary>
    /// Supplies C#-specific pieces for script generation: the code provider, a template name and
    /// namespace imports, all chosen from the newest detected C# installation.
    /// </summary>
    internal class CSharpLanguageUtility: IScriptLanguageUtility
    {
        /// <summary>
        /// Creates a .Net code provider.
        /// </summary>
        /// <returns>.Net code provider.</returns>
        public System.CodeDom.Compiler.CodeDomProvider CreateCodeProvider()
        {
            // Returns a new provider on each call; nothing is cached.
            return new Microsoft.CSharp.CSharpCodeProvider();
        }

        /// <summary>
        /// Probes the installation again on every call. For example, if only the 2015 check
        /// succeeds, the result is "CS2015Template". When nothing is detected, the Unknown value
        /// reaches the default case and throws InvalidOperationException with no message.
        /// </summary>
        public string GetTemplateName()
        {
            string strTemplateName;
            switch( GetInstalledCSharpVersion() )
            {
                    case CSharpVersion.CS2022:
                        strTemplateName = "CS2022Template";
                        break;
                    case CSharpVersion.CS2019:
                        strTemplateName = "CS2019Template";
                        break;
                    case CSharpVersion.CS2017:
                        strTemplateName = "CS2017Template";
                        break;
                    case CSharpVersion.CS2015:
                        strTemplateName = "CS2015Template";
                        break;
                    case CSharpVersion.CS2013:
                        strTemplateName = "CS2013Template";
                        break;
                    case CSharpVersion.CS2012:
                        strTemplateName = "CS2012Template";
                        break;
                    case CSharpVersion.CS2010:
                        strTemplateName = "CS2010Template";
                        break;
                    case CSharpVersion.CS2008:
                        strTemplateName = "CS2008Template";
                        break;
                    case CSharpVersion.CS2005:
                        strTemplateName = "CS2005Template";
                        break;
                    default:
                        throw new System.InvalidOperationException();
            }

 	        return strTemplateName;
        }

        /// <summary>
        /// Adds entries to the Imports of the namespace passed in. Three System namespaces are
        /// always added, and two product namespaces depend on the detected version.
        /// </summary>
        public void AddCommonImports( ref System.CodeDom.CodeNamespace oNamespace )
        {
            oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("System"));
            oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("System.Collections.Generic"));
            oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("System.Text"));
            // Probes again, independently of GetTemplateName. Only CS2005 and CS2008 get the older
            // namespace pair; every other result, including Unknown, gets the newer pair.
            CSharpVersion eVersion = GetInstalledCSharpVersion();
            if( CSharpVersion.CS2005 == eVersion ||
                CSharpVersion.CS2008 == eVersion )
            {
                oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("Galtarix.AscentCapture.Scripting"));
                oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("Galtarix.AscentCaptureModule"));
            }
            else
            {
                oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("Galtarix.AscentCapture.NetScripting"));
                oNamespace.Imports.Add(new System.CodeDom.CodeNamespaceImport("Galtarix.Capture.CaptureModule.InteropServices"));
            }
        }

        public string ImportKeyword
        {
            get
            {
                // The keyword that introduces a namespace import in C#.
                return "using";
            }
        }

        /// <summary>
        /// Declared oldest to newest after Unknown; IsCSharpInstalled relies on this order for its
        /// CS2017 &lt;= comparison.
        /// </summary>
        private enum CSharpVersion { Unknown, CS2005, CS2008, CS2010, CS2012, CS2013, CS2015, CS2017, CS2019, CS2022 };

        /// <summary>
        /// The first version that passes wins. For example, a machine where both the 2019 and 2015
        /// checks pass reports CS2019. Unknown is returned only if all nine checks fail.
        /// </summary>
        private CSharpVersion GetInstalledCSharpVersion()
        {
            // Check from latest to oldest.
            if( IsCSharpInstalled( CSharpVersion.CS2022 ) )
            {
                return CSharpVersion.CS2022;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2019 ) )
            {
                return CSharpVersion.CS2019;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2017 ) )
            {
                return CSharpVersion.CS2017;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2015 ) )
            {
                return CSharpVersion.CS2015;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2013 ) )
            {
                return CSharpVersion.CS2013;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2012 ) )
            {
                return CSharpVersion.CS2012;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2010 ) )
            {
                return CSharpVersion.CS2010;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2008 ) )
            {
                return CSharpVersion.CS2008;
            }
            else if( IsCSharpInstalled( CSharpVersion.CS2005 ) )
            {
                return CSharpVersion.CS2005;
            }
            return CSharpVersion.Unknown;
        }

        /// <summary>
        /// Returns true if any of four sources reports the version: the desktop package check (2017
        /// and newer only), the Visual Studio C# setup key together with its install key, the
        /// VCSExpress key, or the WDExpress key.
        /// </summary>
        private bool IsCSharpInstalled( CSharpVersion eVersion )
        {
            string strVersion = string.Empty;
            switch( eVersion )
            {
                case CSharpVersion.CS2022:
                    // The three newest versions use regular-expression patterns; the older ones
                    // use fixed version strings.
                    strVersion = @"17\.\d+(?:\.\d+|)";
                    break;
                case CSharpVersion.CS2019:
                    strVersion = @"16\.\d+(?:\.\d+|)";
                    break;
                case CSharpVersion.CS2017:
                    strVersion = @"15\.\d+(?:\.\d+|)";
                    break;
                case CSharpVersion.CS2015:
                    strVersion = "14.0";
                    break;
                case CSharpVersion.CS2013:
                    strVersion = "12.0";
                    break;
                case CSharpVersion.CS2012:
                    strVersion = "11.0";
                    break;
                case CSharpVersion.CS2010:
                    strVersion = "10.0";
                    break;
                case CSharpVersion.CS2008:
                    strVersion = "9.0";
                    break;
                case CSharpVersion.CS2005:
                    strVersion = "8.0";
                    break;
            }

            // Because of the enum order, the package check runs only for CS2017, CS2019 and
            // CS2022. For example, CS2015 skips it and goes straight to the registry, while CS2022
            // passes the pattern 17\.\d+(?:\.\d+|).
            if (CSharpVersion.CS2017 <= eVersion && NetScriptUtility.IsManagedDesktopPackageInstalled(strVersion))
            {
                return true;
            }

            object oValue = null;
            // For CS2015 this reads ProductDir from
            // HKLM\SOFTWARE\Microsoft\VisualStudio\14.0\Setup\VC#. GetValue returns null for a
            // missing key and returns the null default for a missing value, so null means absent
            // in both cases. For the newer versions, the pattern text is inserted into the path
            // unchanged.
            object oValue2 = Microsoft.Win32.Registry.GetValue( string.Format("HKEY_LOCAL_MACHINE\\SOFTWARE\\Microsoft\\VisualStudio\\{0}\\Setup\\VC#", strVersion), "ProductDir", null );
            if( oValue2 != null )
            {
                // The Visual Studio branch counts only if both ProductDir and InstallDir exist.
                oValue = Microsoft.Win32.Registry.GetValue( @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VisualStudio\" + strVersion, "InstallDir", null );
                if( oValue != null )
                {
                    return true;
                }
            }

            // If the Visual Studio check fails, the two Express product keys are tried in turn;
            // either one alone is enough.
            oValue = Microsoft.Win32.Registry.GetValue( @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\VCSExpress\" + strVersion, "InstallDir", null );
            if( oValue != null )
            {
                return true;
            }

            oValue = Microsoft.Win32.Registry.GetValue( @"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\WDExpress\" + strVersion, "InstallDir", null );
            if( oValue != null )
            {
                return true;
            }

            return false;
        }
    }

    #endregion

    #region IDocumentWrapper implementations

    /// <summary>
    /// Same test order as the batch factory: the COM Document class first, then the InteropServices
    /// interface, otherwise null.
    /// </summary>
    internal class DocumentWrapperFactory
    {
        internal static IDocumentWrapper Create(object oDocument)
        {
            if (oDocument is Galtarix.AscentCaptureModule.Document)
            {
                return new DocumentWrapper((Galtarix.AscentCaptureModule.Document)oDocument);
            }
            if (oDocument is Galtarix.Capture.CaptureModule.InteropServices.IDocument)
            {
                return new ManagedDocumentWrapper((Galtarix.Capture.CaptureModule.InteropServices.IDocument)oDocument);
            }
            return null;
        }
    }

    /// <summary>
    /// Owns the COM document and releases it on Dispose.
    /// </summary>
    internal class DocumentWrapper : IDocumentWrapper, IDisposable
    {
        private Galtarix.AscentCaptureModule.Document m_oDocument = null;
        private bool m_bDisposed = false;

        internal DocumentWrapper(Galtarix.AscentCaptureModule.Document oDocument)
        {
            m_oDocument = oDocument;
        }

        #region Galtarix.AscentCapture.Scripting.NetScript.IDocumentWrapper Members

        public object Document
        {
            get
            {
                return m_oDocument;
            }
        }

        public object Batch
        {
            get
            {
                // Each call reads through the _Document interface. The returned batch is not
                // wrapped, and this wrapper's Dispose does not release it.
                return ((Galtarix.AscentCaptureModule._Document)m_oDocument).Batch;
            }
        }

        public object IndexFields
        {
            get
            {
                // Also returned unwrapped and unreleased by this wrapper.
                return ((Galtarix.AscentCaptureModule._Document)m_oDocument).IndexFields;
            }
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.AscentCaptureModule.Document);
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if (!m_bDisposed)
            {
                Dispose(true);
                System.GC.SuppressFinalize(this);
            }
        }

        protected void Dispose(bool bDisposing)
        {
            if (!m_bDisposed)
            {
                // Releases only the document itself; objects already handed out through Batch or
                // IndexFields are not touched.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oDocument);
                m_bDisposed = true;
            }
        }

        #endregion
    }

    /// <summary>
    /// Wraps the InteropServices document with the same disposable-flag handling as
    /// ManagedBatchWrapper.
    /// </summary>
    internal class ManagedDocumentWrapper : IDocumentWrapper, IDisposable
    {
        private Galtarix.Capture.CaptureModule.InteropServices.IDocument m_oDocument = null;
        private bool m_bDisposed = false;

        internal ManagedDocumentWrapper(Galtarix.Capture.CaptureModule.InteropServices.IDocument oDocument)
        {
            // Keeps the document non-disposable for as long as the wrapper holds it.
            m_oDocument = oDocument;
            // The document retrieved from NetScript must not be disposable because the ApiObjectWrapper in Dispose will destroy the API object if it is disposable.
            m_oDocument.SetObjectDisposable(false);
        }

        #region Galtarix.AscentCapture.Scripting.NetScript.IDocumentWrapper Members

        public object Document
        {
            get
            {
                return m_oDocument;
            }
        }

        public object Batch
        {
            get
            {
                // Read straight from the interface; the result is not wrapped.
                return m_oDocument.Batch;
            }
        }

        public object IndexFields
        {
            get
            {
                return m_oDocument.IndexFields;
            }
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.Capture.CaptureModule.InteropServices.IDocument);
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if (!m_bDisposed)
            {
                Dispose(true);
                System.GC.SuppressFinalize(this);
            }
        }

        protected void Dispose(bool bDisposing)
        {
            if (!m_bDisposed)
            {
                // Allow the ApiObjectWrapper to delete the API object when we are finished with it.
                m_oDocument.SetObjectDisposable(true);
                // The flag was set back to true on the line above, so disposing this
                // ApiObjectWrapper acts on the document.
                using (Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IDocument> apiObjectWrapper = new Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IDocument>(m_oDocument))
                {
                }
                m_bDisposed = true;
            }
        }

        #endregion
    }

    #endregion

    #region IFieldWrapper implementations

    /// <summary>
    /// Tests four types in a fixed order: COM IndexField, COM BatchField, InteropServices
    /// IIndexField, then IBatchField. The first match decides the wrapper, and anything else,
    /// including null, gives null.
    /// </summary>
    internal class FieldWrapperFactory
    {
        internal static IFieldWrapper Create(object oField)
        {
            if (oField is Galtarix.AscentCaptureModule.IndexField)
            {
                return new IndexFieldWrapper((Galtarix.AscentCaptureModule.IndexField)oField);
            }
            if (oField is Galtarix.AscentCaptureModule.BatchField)
            {
                return new BatchFieldWrapper((Galtarix.AscentCaptureModule.BatchField)oField);
            }
            if (oField is Galtarix.Capture.CaptureModule.InteropServices.IIndexField)
            {
                return new ManagedIndexFieldWrapper((Galtarix.Capture.CaptureModule.InteropServices.IIndexField)oField);
            }
            if (oField is Galtarix.Capture.CaptureModule.InteropServices.IBatchField)
            {
                return new ManagedBatchFieldWrapper((Galtarix.Capture.CaptureModule.InteropServices.IBatchField)oField);
            }
            return null;
        }
    }

    /// <summary>
    /// Exposes a COM batch field through IFieldWrapper, reading every property through the
    /// _BatchField interface.
    /// </summary>
    internal class BatchFieldWrapper : IFieldWrapper, IDisposable
    {
        private Galtarix.AscentCaptureModule.BatchField m_oBatchField = null;
        private bool m_bDisposed = false;

        internal BatchFieldWrapper(Galtarix.AscentCaptureModule.BatchField oIndexField)
        {
            m_oBatchField = oIndexField;
        }

        #region IFieldWrapper Members

        public object Field
        {
            get
            {
                return m_oBatchField;
            }
        }

        public int SqlType
        {
            get
            {
                return  ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).SqlType;
            }
        }

        public int NumericPrecision
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).NumericPrecision;
            }
        }

        public int NumericScale
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).NumericScale;
            }
        }

        public int Length
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).Length;
            }
        }

        /// <summary>
        /// Explicit interface implementation, so the value can only be read through an
        /// IFieldWrapper reference and not through the class.
        /// </summary>
        string IFieldWrapper.get_Value()
        {
            return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).Value;
        }

        /// <summary>
        /// The ref string is only read; the method never writes back to it.
        /// </summary>
        void IFieldWrapper.set_Value(ref string strValue)
        {
            ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).Value = strValue;
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.AscentCaptureModule.BatchField);
            }
        }

        public string TypeName
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).TypeName;
            }
        }

        public string Name
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).Name;
            }
        }

        public string GetTypeCustomStorageString(string strName)
        {
            // Passes the name straight through to the COM indexed property.
            return ((Galtarix.AscentCaptureModule._BatchField)m_oBatchField).get_TypeCustomStorageString(strName);
        }

        public bool IsManagedScripting
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if ( !m_bDisposed )
            {
                Dispose( true );
                System.GC.SuppressFinalize( this );
            }
        }

        protected void Dispose( bool bDisposing )
        {
            if ( !m_bDisposed )
            {
                // Releases only the field; strings read from it earlier remain valid because they
                // are managed copies.
                System.Runtime.InteropServices.Marshal.ReleaseComObject( m_oBatchField );
                m_bDisposed = true;
            }
        }
        #endregion
    }

    /// <summary>
    /// Same shape as BatchFieldWrapper, but it reads through _IndexField and adds a Table property.
    /// </summary>
    internal class IndexFieldWrapper : IFieldWrapper, IDisposable
    {
        private Galtarix.AscentCaptureModule.IndexField m_oIndexField = null;
        private bool m_bDisposed = false;

        internal IndexFieldWrapper(Galtarix.AscentCaptureModule.IndexField oIndexField)
        {
            m_oIndexField = oIndexField;
        }

        #region IFieldWrapper Members

        public object Field
        {
            get
            {
                return m_oIndexField;
            }
        }

        public int SqlType
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).SqlType;
            }
        }

        public int NumericPrecision
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).NumericPrecision;
            }
        }

        public int NumericScale
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).NumericScale;
            }
        }

        public int Length
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).Length;
            }
        }

        string IFieldWrapper.get_Value()
        {
            return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).Value;
        }

        void IFieldWrapper.set_Value(ref string strValue)
        {
            ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).Value = strValue;
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.AscentCaptureModule.IndexField);
            }
        }

        public string TypeName
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).TypeName;
            }
        }

        public string Name
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).Name;
            }
        }

        public Galtarix.AscentCaptureModule.Table Table
        {
            get
            {
                // Returns the COM Table typed as Table rather than object; it is not wrapped and
                // not released by this wrapper.
                return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).Table;
            }
        }

        public string GetTypeCustomStorageString(string strName)
        {
            return ((Galtarix.AscentCaptureModule._IndexField)m_oIndexField).get_TypeCustomStorageString(strName);
        }

        public bool IsManagedScripting
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if ( !m_bDisposed )
            {
                Dispose( true );
                System.GC.SuppressFinalize( this );
            }
        }

        protected void Dispose( bool bDisposing )
        {
            if ( !m_bDisposed )
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject( m_oIndexField );
                m_bDisposed = true;
            }
        }
        #endregion
    }

    /// <summary>
    /// Wraps the InteropServices batch field. Unlike the other wrappers, it has no Dispose(bool)
    /// overload and does its disposal inside Dispose.
    /// </summary>
    internal class ManagedBatchFieldWrapper : IFieldWrapper, IDisposable
    {
        private Galtarix.Capture.CaptureModule.InteropServices.IBatchField m_oBatchField = null;
        private bool m_bDisposed = false;
        
        internal ManagedBatchFieldWrapper( Galtarix.Capture.CaptureModule.InteropServices.IBatchField oIndexField )
        {
            m_oBatchField = oIndexField;
            // The batch field retrieved from NetScript must not be disposable because the ApiObjectWrapper in Dispose will destroy the API object if it is disposable.
            m_oBatchField.SetObjectDisposable(false);
        }

        #region IFieldWrapper Members

        public string TypeName
        {
            get
            {
                return m_oBatchField.TypeName;
            }
        }

        public string Name
        {
            get
            {
                return m_oBatchField.Name;
            }
        }

        public string GetTypeCustomStorageString(string strName)
        {
            return m_oBatchField.get_TypeCustomStorageString(strName);
        }
        public object Field
        {
            get
            {
                return m_oBatchField;
            }
        }

        public int SqlType
        {
            get
            {
                return m_oBatchField.SqlType;
            }
        }

        public int NumericPrecision
        {
            get
            {
                return m_oBatchField.NumericPrecision;
            }
        }

        public int NumericScale
        {
            get
            {
                return m_oBatchField.NumericScale;
            }
        }

        public int Length
        {
            get
            {
                return m_oBatchField.Length;
            }
        }

        /// <summary>
        /// Public and implicitly implemented, so the value can be read both through the interface
        /// and directly on this class.
        /// </summary>
        public string get_Value()
        {
            return m_oBatchField.Value;
        }

        public void set_Value( ref string strValue)
        {
            // The ref argument is only read, as in the COM wrappers.
            m_oBatchField.Value = strValue;
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.Capture.CaptureModule.InteropServices.IBatchField);
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if (!m_bDisposed)
            {
                // Allow the ApiObjectWrapper to delete the API object when we are finished with it.
                m_oBatchField.SetObjectDisposable(true);
                using (Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IBatchField> apiObjectWrapper = new Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IBatchField>(m_oBatchField))
                {
                }
                // Set only after disposal returns without throwing, so a failed attempt can be
                // retried.
                m_bDisposed = true;
            }
        }

        #endregion
    }

    /// <summary>
    /// Wraps the InteropServices index field and adds HasTypeCustomStorageString and a typed Table
    /// to the shared field members.
    /// </summary>
    internal class ManagedIndexFieldWrapper : IFieldWrapper, IDisposable
    {
        private Galtarix.Capture.CaptureModule.InteropServices.IIndexField m_oIndexField = null;
        private bool m_bDisposed = false;
        
        internal ManagedIndexFieldWrapper( Galtarix.Capture.CaptureModule.InteropServices.IIndexField oIndexField )
        {
            m_oIndexField = oIndexField;
            // The index field retrieved from NetScript must not be disposable because the ApiObjectWrapper in Dispose will destroy the API object if it is disposable.
            m_oIndexField.SetObjectDisposable(false);
        }

        #region IFieldWrapper Members

        public string TypeName
        {
            get
            {
                return m_oIndexField.TypeName;
            }
        }

        public string Name
        {
            get
            {
                return m_oIndexField.Name;
            }
        }

        public string GetTypeCustomStorageString(string strName)
        {
            return m_oIndexField.get_TypeCustomStorageString(strName);
        }

        /// <summary>
        /// Asks the field only when it is the concrete InteropServices IndexField class. Any other
        /// IIndexField implementation gets true without being asked.
        /// </summary>
        public bool HasTypeCustomStorageString(string strName)
        {
            if (m_oIndexField is Galtarix.Capture.CaptureModule.InteropServices.IndexField)
            {
                Galtarix.Capture.CaptureModule.InteropServices.IndexField idxField = (Galtarix.Capture.CaptureModule.InteropServices.IndexField)m_oIndexField;
                return idxField.get_HasTypeCustomStorageString(strName);
            }
            else
                return true;
        }

        public object Field
        {
            get
            {
                return m_oIndexField;
            }
        }

        public int SqlType
        {
            get
            {
                return m_oIndexField.SqlType;
            }
        }

        public int NumericPrecision
        {
            get
            {
                return m_oIndexField.NumericPrecision;
            }
        }

        public int NumericScale
        {
            get
            {
                return m_oIndexField.NumericScale;
            }
        }

        public int Length
        {
            get
            {
                return m_oIndexField.Length;
            }
        }

        public string get_Value()
        {
            return m_oIndexField.Value;
        }

        public void set_Value( ref string strValue)
        {
            m_oIndexField.Value = strValue;
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.Capture.CaptureModule.InteropServices.IIndexField);
            }
        }

        public Galtarix.Capture.CaptureModule.InteropServices.Table Table
        {
            get
            {
                // The cast throws InvalidCastException if the interface returns some other object;
                // a null passes through as null.
                return (Galtarix.Capture.CaptureModule.InteropServices.Table) m_oIndexField.Table;
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if (!m_bDisposed)
            {
                // Allow the ApiObjectWrapper to delete the API object when we are finished with it.
                m_oIndexField.SetObjectDisposable(true);
                using (Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IIndexField> apiObjectWrapper = new Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IIndexField>(m_oIndexField))
                {
                }
                m_bDisposed = true;
            }
        }

        #endregion
    }

    /// <summary>
    /// Although the class name mentions index fields, the extension applies to every object; all
    /// four managed wrappers use it.
    /// </summary>
    internal static class ManagedIndexFieldExtensions
    {
        // GCHandle defines a protected function: protected void SetObjectDisposable( bool disposable )
        public static void SetObjectDisposable(this object oApiObj, bool bDisposable)
        {
            // A null object is ignored, which lets the extension be called on a null reference
            // without throwing.
            if( null != oApiObj )
            {
                // Looks up a non-public instance method by name on the runtime type. If there is
                // none, the call is skipped silently, so objects without the method are left
                // unchanged.
                System.Reflection.MethodInfo methodInfo = oApiObj.GetType().GetMethod("SetObjectDisposable", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
                if( null != methodInfo )
                {
                    // An exception thrown inside the invoked method reaches the caller wrapped in
                    // a TargetInvocationException.
                    methodInfo.Invoke(oApiObj, new object[] { bDisposable });
                }
            }
        }
    }

    #endregion

    #region IFolderWrapper implementations

    /// <summary>
    /// Same test order as the other factories: the COM Folder class first, then IFolder, otherwise
    /// null.
    /// </summary>
    internal class FolderWrapperFactory
    {
        public static IFolderWrapper Create(object oFolder)
        {
            if (oFolder is Galtarix.AscentCaptureModule.Folder)
            {
                return new FolderWrapper((Galtarix.AscentCaptureModule.Folder)oFolder);
            }
            if (oFolder is Galtarix.Capture.CaptureModule.InteropServices.IFolder)
            {
                return new ManagedFolderWrapper((Galtarix.Capture.CaptureModule.InteropServices.IFolder)oFolder);
            }
            return null;
        }
    }

    /// <summary>
    /// Owns the COM folder and releases it on Dispose.
    /// </summary>
    internal class FolderWrapper : IFolderWrapper, IDisposable
    {
        private Galtarix.AscentCaptureModule.Folder m_oFolder = null;
        private bool m_bDisposed = false;

        internal FolderWrapper(Galtarix.AscentCaptureModule.Folder oFolder)
        {
            m_oFolder = oFolder;
        }

        #region Galtarix.AscentCapture.Scripting.NetScript.IFolderWrapper Members

        public object Folder
        {
            get
            {
                return m_oFolder;
            }
        }

        public object Batch
        {
            get
            {
                // Read through the _Folder interface on each call; the batch is neither wrapped
                // nor released here.
                return ((Galtarix.AscentCaptureModule._Folder)m_oFolder).Batch;
            }
        }

        public object IndexFields
        {
            get
            {
                return ((Galtarix.AscentCaptureModule._Folder)m_oFolder).IndexFields;
            }
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.AscentCaptureModule.Folder);
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if (!m_bDisposed)
            {
                Dispose(true);
                System.GC.SuppressFinalize(this);
            }
        }

        protected void Dispose(bool bDisposing)
        {
            if (!m_bDisposed)
            {
                // Releases only the folder, not objects already returned through Batch or
                // IndexFields.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(m_oFolder);
                m_bDisposed = true;
            }
        }

        #endregion
    }

    /// <summary>
    /// Wraps the InteropServices folder with the same disposable-flag handling as the other managed
    /// wrappers.
    /// </summary>
    internal class ManagedFolderWrapper : IFolderWrapper, IDisposable
    {
        private Galtarix.Capture.CaptureModule.InteropServices.IFolder m_oFolder = null;
        private bool m_bDisposed = false;

        internal ManagedFolderWrapper(Galtarix.Capture.CaptureModule.InteropServices.IFolder oFolder)
        {
            m_oFolder = oFolder;
            // The folder retrieved from NetScript must not be disposable because the ApiObjectWrapper in Dispose will destroy the API object if it is disposable.
            m_oFolder.SetObjectDisposable(false);
        }

        #region IFolderWrapper Members

        public object Folder
        {
            get
            {
                return m_oFolder;
            }
        }

        public object Batch
        {
            get
            {
                // Read straight from the interface; the result is not wrapped.
                return m_oFolder.Batch;
            }
        }

        public object IndexFields
        {
            get
            {
                return m_oFolder.IndexFields;
            }
        }

        public Type Type
        {
            get
            {
                return typeof(Galtarix.Capture.CaptureModule.InteropServices.IFolder);
            }
        }

        public bool IsManagedScripting
        {
            get
            {
                return true;
            }
        }

        #endregion

        #region IDispose methods

        public void Dispose()
        {
            if (!m_bDisposed)
            {
                Dispose(true);
                System.GC.SuppressFinalize(this);
            }
        }

        protected void Dispose(bool bDisposing)
        {
            if (!m_bDisposed)
            {
                // Allow the ApiObjectWrapper to delete the API object when we are finished with it.
                m_oFolder.SetObjectDisposable(true);
                // Disposing the ApiObjectWrapper immediately after the flag is set back to true is
                // what finally disposes the folder.
                using (Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IFolder> apiObjectWrapper = new Galtarix.Capture.CaptureModule.ApiObjectWrapper<Galtarix.Capture.CaptureModule.InteropServices.IFolder>(m_oFolder))
                {
                }
                m_bDisposed = true;
            }
        }

        #endregion
    }

    #endregion
}
