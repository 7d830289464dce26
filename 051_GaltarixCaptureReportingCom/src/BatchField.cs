/*
 * Wraps one reporting-side batch field for COM, forwarding Name and Value to it. When the wrapped
 * field is null, as it is when BatchFieldCollection.AddBatchField runs with reporting disabled,
 * both properties read as null and writes are discarded.
 */
using System;
 using System.Runtime.InteropServices;
 using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.ReportingCom
{
    [ProgId("Galtarix.Capture.ReportingCom.BatchField")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D682216B-49E6-41E3-8814-A3E4B92EF3B0")]
    public class BatchField : Interfaces.IBatchField
    {
        /// <summary>
        /// Set once by the internal constructor and never replaced, so a wrapper around null stays
        /// inert for its lifetime.
        /// </summary>
        private readonly IBatchField _implementation;

        internal BatchField(IBatchField item)
        {
            _implementation = item;
        }

        public string Name
        {
            get
            {
                if (_implementation == null)
                    return null;
                return _implementation.Name;
            }
            set
            {
                if (_implementation != null)
                    _implementation.Name = value;
            }
        }

        public string Value
        {
            get
            {
                if (_implementation == null)
                    return null;
                return _implementation.Value;
            }
            set
            {
                if (_implementation != null)
                    _implementation.Value = value;
            }
        }
    }
}
