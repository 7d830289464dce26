/*
 * Carries batch identity and description for COM clients, storing every property on a
 * reporting-side object that the constructor creates only when reporting is enabled. Without that
 * object each getter returns a fallback and each setter discards the value, so client code runs
 * the same way in both modes.
 */
using System;
 using System.Runtime.InteropServices;
 using Galtarix.Capture.Reporting;
 using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.ReportingCom
{
    [ProgId("Galtarix.Capture.ReportingCom.BatchInfo")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("AB3EBCDF-D762-4802-BED6-B58963CFB3A8")]
    public class BatchInfo : Interfaces.IBatchInfo
    {
        /// <summary>
        /// Internal so other classes in this assembly can reach the reporting-side object. Null
        /// means reporting was off when this instance was constructed, and enabling it later does
        /// not fill it in.
        /// </summary>
        internal IBatchInfo Implementation;

        /// <summary>
        /// Uses the same type-name rewrite as AdminSession, so the target becomes
        /// Galtarix.Capture.Reporting.BatchInfo in the Galtarix.Capture.Reporting assembly. An
        /// unresolved name makes CreateInstance throw.
        /// </summary>
        public BatchInfo()
        {
            if (Galtarix.Capture.ReportingCom.Settings.ReportingEnabled())
            {
                var assemblyQualifiedName = this.GetType().AssemblyQualifiedName;
                string fixedName = assemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting");
                Type type = Type.GetType(fixedName);
               
                Implementation = (IBatchInfo) Activator.CreateInstance(type);
            }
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

        public string Name
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.Name;
            }
            set
            {
                if (Implementation != null)
                    Implementation.Name = value;
            }
        }

        /// <summary>
        /// Returns -1 without a reporting object, so a disabled instance reports -1 whatever
        /// priority was assigned to it.
        /// </summary>
        public int Priority
        {
            get
            {
                if (Implementation == null)
                    return -1;
                return Implementation.Priority;
            }
            set
            {
                if (Implementation != null)
                    Implementation.Priority = value;
            }
        }

        /// <summary>
        /// The string properties, including ClassName and ClassDescription, all fall back to null
        /// rather than an empty string.
        /// </summary>
        public string ClassName
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.ClassName;
            }
            set
            {
                if (Implementation != null)
                    Implementation.ClassName = value;
            }
        }

        public string ClassDescription
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.ClassDescription;
            }
            set
            {
                if (Implementation != null)
                    Implementation.ClassDescription = value;
            }
        }

        public string Description
        {
            get
            {
                if (Implementation == null)
                    return null;
                return Implementation.Description;
            }
            set
            {
                if (Implementation != null)
                    Implementation.Description = value;
            }
        }
    }
}
