/*
 * Wraps one reporting-side document for COM, forwarding its identity, classification and
 * completion properties. It creates index field and page wrappers through AddField and AddPage.
 * Instances come from the internal constructor, and a null wrapped document turns every member
 * into a no-op with fallback results.
 */
using System;
 using System.Runtime.InteropServices;
 using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.ReportingCom
{
    [ProgId("Galtarix.Capture.ReportingCom.Document")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("A62BC181-1A2A-43BC-B33D-6E64CA7BE5F7")]
    public class Document : Interfaces.IDocument
    {
        /// <summary>
        /// The null initializer is overwritten by the constructor. The field is internal so code in
        /// this assembly can reach the reporting-side document.
        /// </summary>
        internal IDocument Implementation = null;

        internal Document(IDocument item)
        {
            this.Implementation = item;
        }

        public string Id
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.Id;
            }
            set
            {
                if (Implementation != null)
                    Implementation.Id = value;
            }
        }

        public string DocumentClassName
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.DocumentClassName;
            }
            set
            {
                if (Implementation != null)
                    Implementation.DocumentClassName = value;
            }
        }

        public string FormTypeName
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.FormTypeName;
            }
            set
            {
                if (Implementation != null)
                    Implementation.FormTypeName = value;
            }
        }

        /// <summary>
        /// Falls back to -1 when there is no wrapped document, while IsFormIdConfident falls back
        /// to false. The two values are stored separately and neither is derived from the other
        /// here.
        /// </summary>
        public int FormIdConfidence
        {
            get
            {
                if (Implementation == null)
                    return -1;
                return Implementation.FormIdConfidence;
            }
            set
            {
                if (Implementation != null)
                    Implementation.FormIdConfidence = value;
            }
        }

        public bool IsFormIdConfident
        {
            get
            {
                if (Implementation == null)
                    return false;
                return Implementation.IsFormIdConfident;
            }
            set
            {
                if (Implementation != null)
                    Implementation.IsFormIdConfident = value;
            }
        }

        public bool IsCompleted
        {
            get
            {
                if (Implementation == null)
                    return false;
                return Implementation.IsCompleted;
            }
            set
            {
                if (Implementation != null)
                    Implementation.IsCompleted = value;
            }
        }

        /// <summary>
        /// Always returns a fresh IndexField, wrapping null when there is no document, so COM
        /// callers never get a null reference. Calling it twice yields two distinct wrappers.
        /// </summary>
        public Interfaces.IIndexField AddField(string name, string value)
        {
            IIndexField field = null;
            if (Implementation != null)
                field =  Implementation.AddField(name, value);
            return new IndexField(field);
        }

        /// <summary>
        /// Follows the same pattern as AddField: the id is forwarded unchanged, and a new Page
        /// wrapper is returned even without a wrapped document.
        /// </summary>
        public Interfaces.IPage AddPage(string id)
        {
            IPage page = null;
            if (Implementation != null)
                page = Implementation.AddPage(id);
           return new Page(page);
        }
    }
}
