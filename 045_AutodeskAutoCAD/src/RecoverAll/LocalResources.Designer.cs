namespace Autodesk.AutoCAD.RecoverAll
{
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Resources;
    using System.Runtime.CompilerServices;

    [DebuggerNonUserCode,
     GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
    internal class LocalResources
    {
        private static ResourceManager resourceMan;
        private static CultureInfo resourceCulture;
        internal LocalResources()
        {
        }
        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new ResourceManager("Autodesk.AutoCAD.RecoverAll.LocalResources", typeof(LocalResources).Assembly);
                }
                return resourceMan;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Advanced)]
        internal static CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static string CommandCanceledError
        {
            get
            {
                return ResourceManager.GetString("CommandCanceledError", resourceCulture);
            }
        }

        internal static string DrawingHeader
        {
            get
            {
                return ResourceManager.GetString("DrawingHeader", resourceCulture);
            }
        }

        internal static string DrawingNotFoundError
        {
            get
            {
                return ResourceManager.GetString("DrawingNotFoundError", resourceCulture);
            }
        }

        internal static string DrawingNotRecoverableError
        {
            get
            {
                return ResourceManager.GetString("DrawingNotRecoverableError", resourceCulture);
            }
        }

        internal static string DrawingReadOnlyError
        {
            get
            {
                return ResourceManager.GetString("DrawingReadOnlyError", resourceCulture);
            }
        }

        internal static string DrawingRecoverLog
        {
            get
            {
                return ResourceManager.GetString("DrawingRecoverLog", resourceCulture);
            }
        }

        internal static string DrawingRecoverLogHeader
        {
            get
            {
                return ResourceManager.GetString("DrawingRecoverLogHeader", resourceCulture);
            }
        }

        internal static string DrawingSaveError
        {
            get
            {
                return ResourceManager.GetString("DrawingSaveError", resourceCulture);
            }
        }

        internal static string dwgFilter
        {
            get
            {
                return ResourceManager.GetString("dwgFilter", resourceCulture);
            }
        }

        internal static string FileNotFound
        {
            get
            {
                return ResourceManager.GetString("FileNotFound", resourceCulture);
            }
        }

        internal static string HostReadOnlyError
        {
            get
            {
                return ResourceManager.GetString("HostReadOnlyError", resourceCulture);
            }
        }

        internal static string LogFileNotFoundError
        {
            get
            {
                return ResourceManager.GetString("LogFileNotFoundError", resourceCulture);
            }
        }

        internal static string PathHeader
        {
            get
            {
                return ResourceManager.GetString("PathHeader", resourceCulture);
            }
        }

        internal static string ProgressFormatText
        {
            get
            {
                return ResourceManager.GetString("ProgressFormatText", resourceCulture);
            }
        }

        internal static string Rpt
        {
            get
            {
                return ResourceManager.GetString("Rpt", resourceCulture);
            }
        }

        internal static string SelectFile
        {
            get
            {
                return ResourceManager.GetString("SelectFile", resourceCulture);
            }
        }

        internal static string UnexpectedError
        {
            get
            {
                return ResourceManager.GetString("UnexpectedError", resourceCulture);
            }
        }

        internal static string XSLTFile1
        {
            get
            {
                return ResourceManager.GetString("XSLTFile1", resourceCulture);
            }
        }
    }
}
