/*
 * Collects batch fields for COM clients by wrapping a reporting-side collection that is created
 * only when reporting is enabled. BatchSession.Close later unwraps it through Implementation.
 */
using System;
 using System.Runtime.InteropServices;
 using Galtarix.Capture.Reporting;
 using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.ReportingCom
{
    [ProgId("Galtarix.Capture.ReportingCom.BatchFieldCollection")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("21C61CB8-ADC4-4845-AA4F-7783B18A0CC1")]
    public class BatchFieldCollection : Interfaces.IBatchFieldCollection
    {
        /// <summary>
        /// Stays null when reporting is disabled, and is internal so BatchSession can pass the
        /// reporting-side collection on.
        /// </summary>
        internal IBatchFieldCollection Implementation;

        public BatchFieldCollection()
        {
            if (Galtarix.Capture.ReportingCom.Settings.ReportingEnabled())
            {
                var assemblyQualifiedName = this.GetType().AssemblyQualifiedName;
                string fixedName = assemblyQualifiedName.Replace("Capture.ReportingCom", "Capture.Reporting");
                Type type = Type.GetType(fixedName);
                Implementation = (IBatchFieldCollection) Activator.CreateInstance(type);
            }
        }

        /// <summary>
        /// Always returns a new BatchField, wrapping null when there is no reporting collection, so
        /// COM callers never receive a null reference.
        /// </summary>
        public Interfaces.IBatchField AddBatchField(string name, string value)
        {
            IBatchField batchField = null;
            if (Implementation != null)
                batchField = Implementation.AddBatchField(name, value);
            return new BatchField(batchField);
        }
    }
}
