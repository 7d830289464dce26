/*
 * Declares the work-item priority and status enums and the notification delegate, and exposes a
 * lazily created singleton. The singleton forwards submit, cancel and notifier registration to
 * DasLocalServiceProvider.Instance, so all callers share that provider's queue and Notifier event.
 */
using System;

namespace DasClientLibrary
{
    public enum WorkItemPriority
    {
        eLow,
        eNormal,
        eHigh
    }

    public enum WorkItemStatus
    {
        eNotSubmitted,
        eSubmitting,
        eSubmitted,
        ePending,
        eInprogress,
        eOutputFileReady,
        eOutputJsonReady,
        eSuccess,
        eCancelled,
        eFailedInstructions
    }

    /// <summary>
    /// res carries the raw JSON text of the received message that produced the status.
    /// </summary>
    public delegate void NotifyWorkItemDelegate(string conversationId, WorkItemStatus status, string res);

            // Singleton class to launch Das.cs server, websocket communication to the server.
    public class DasClientHost
    {
        private DasClientHost() { }
        private static readonly Lazy<DasClientHost> lazy = new Lazy<DasClientHost>(() => new DasClientHost());
        private DasServiceProvider Provider => DasLocalServiceProvider.Instance;

        public static DasClientHost Instance => lazy.Value;
        public void Submit(DasWorkItem wi)
        {
            this.Provider.Submit(wi);
        }
        public void Cancel(DasWorkItem wi)
        {
            this.Provider.Cancel(wi);
        }
        /// <summary>
        /// The string is looked up as a conversation id in the provider's queue; an id that is not
        /// queued does nothing.
        /// </summary>
        public void Cancel(string jobId) => this.Provider.CancelWorkItem(jobId);

        public void RegisterNotifier(NotifyWorkItemDelegate notifier)
        {
            var instance = Instance.Provider;
            instance.Notifier += notifier;
        }

        internal void UnregisterNotifier(NotifyWorkItemDelegate notifier)
        {
            var instance = Instance.Provider;
            instance.Notifier -= notifier;
        }

        internal void CancelWorkItem(string cId) => Provider?.CancelWorkItem(cId);
    }
}
