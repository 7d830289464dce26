/*
 * Presents one reporting-side batch session to COM, with an edit session wrapper created alongside
 * it and handed out by GetEditSession. Close converts the COM batch state to the reporting enum
 * and unwraps each optional collection before forwarding. When the wrapped session is null, Close
 * does nothing and the edit session is an inert wrapper, so callers never need a null check.
 */
using System;
 using System.Runtime.InteropServices;
 using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.ReportingCom
{
    [ProgId("Galtarix.Capture.ReportingCom.BatchSession")]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("BC29A6F1-B6B1-4542-BAAD-ABFFF7734321")]
    public class BatchSession : Interfaces.IBatchSession
    {
        private readonly IBatchSession Implementation;
        /// <summary>
        /// Built once in the constructor and never null, so GetEditSession returns the same object
        /// on every call.
        /// </summary>
        private readonly Interfaces.IBatchEditSession EditImplementation;

        internal BatchSession(IBatchSession batchSession, Boolean interactive)
        {
            Implementation = batchSession;
            if (batchSession != null)
            {
                // The reporting edit session is fetched once here, and if it comes back null the
                // wrapper behaves as disabled.
                IBatchEditSession edit = Implementation.GetEditSession();
                this.EditImplementation = new BatchEditSession(edit);
            }
            else
            {
                this.EditImplementation = new BatchEditSession(null);
            }
        }

        /// <summary>
        /// Each collection may be null and is then forwarded as null; a non-null one must be the
        /// concrete wrapper class or the cast throws InvalidCastException. The state is converted
        /// only when there is a session, so an unknown state is not rejected when reporting is off.
        /// </summary>
        public void Close(Interfaces.BatchState state, Interfaces.IBatchFieldCollection batchFields, Interfaces.IPageCollection loosePages, Interfaces.IDocumentCollection documents)
        {
            if (Implementation != null)
                Implementation.Close(
                    AbsStateToReportingState(state),
                    (batchFields == null ? null : ((BatchFieldCollection)batchFields).Implementation),
                    (loosePages == null ? null : ((PageCollection)loosePages).Implementation),
                    (documents == null ? null : ((DocumentCollection)documents).Implementation)
                    );
        }

        /// <summary>
        /// Maps by member name rather than by number, so the two enums need not share underlying
        /// values. For example, (BatchState)99 reaches the default branch and throws
        /// ArgumentException with the message "99".
        /// </summary>
        private static Galtarix.Capture.Reporting.Interfaces.BatchState AbsStateToReportingState(Galtarix.Capture.ReportingCom.Interfaces.BatchState state)
        {
            switch (state)
            {
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.Ready:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.Ready;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.InProgress:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.InProgress;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.Suspended:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.Suspended;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.Error:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.Error;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.Completed:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.Completed;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.Reserved:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.Reserved;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.InProgress2:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.InProgress2;
                case Galtarix.Capture.ReportingCom.Interfaces.BatchState.Deleted:
                    return Galtarix.Capture.Reporting.Interfaces.BatchState.Deleted;
                default:
                    throw new ArgumentException(state.ToString());
            }
        }

        public Interfaces.IBatchEditSession GetEditSession()
        {
            return EditImplementation;
        }
    }
}
