/*
 * Wraps licensing cleanup in two forms. The first is a disposable holder that releases a COM
 * object when its using scope ends. The second is a pair of workers built on SABackgroundWorker,
 * each created with a delay and normal thread priority. Each worker's DoWork calls a single
 * cleanup or flush method on the object it was given. Both workers discard any exception passed to
 * HandleException.
 */
using System;
using System.Linq;
using Galtarix.SAL.Server;
using System.Runtime.InteropServices;
using Galtarix.SAL.SALicImpLib;
using Galtarix.SAL.Common;
using System.Threading;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.ServiceModel.Configuration;

namespace Galtarix.Licensing
{
    internal class ComObjectReleaser: IDisposable
    {
        object m_comObject;

        public ComObjectReleaser(object comObject)
        {
            m_comObject = comObject;
        }

        public void Dispose()
        {
            // A null object is accepted, and Dispose then does nothing.
            if (m_comObject != null)
            {
                Marshal.ReleaseComObject(m_comObject);
            }
        }
    }

    internal class LicConnectionCleanupWorker: SABackgroundWorker
    {
        SALicInterface m_oLicInf;

        internal LicConnectionCleanupWorker(SALicInterface oLicInf, TimeSpan oDelayTime): base(oDelayTime, ThreadPriority.Normal)
        {
            // Assigned before OnStart is called, so the field already holds the interface when the
            // worker is started.
            m_oLicInf = oLicInf;
            OnStart();
        }

        protected override void HandleException(Exception oException)
        {
            // We ignore any exceptions from the cleanup thread
        }

        protected override string GetBackgroundThreadName()
        {
            // The thread name is stored encoded and is decoded again on every call.
            return StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓎᓛᒉᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒉᒬᓕᓎᓊᓗᓞᓙ");
        }

        protected override bool DoWork()
        {
            // perform library specific cleanup actions
            m_oLicInf.LicConnectionCleanup();
            return false;
        }
    }

    internal class LicBackgroundFlushWorker : SABackgroundWorker
    {
        ILicInterfaceImp m_oImp;

        internal LicBackgroundFlushWorker(ILicInterfaceImp oImp, TimeSpan oDelayTime): base(oDelayTime, ThreadPriority.Normal)
        {
            // Stored before OnStart for the same reason as in the cleanup worker, so the flush
            // target is set when the worker starts.
            m_oImp = oImp;
            OnStart();
        }

        protected override void HandleException(Exception oException)
        {
            // We ignore any exceptions from the flush thread
        }

        protected override string GetBackgroundThreadName()
        {
            return StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒼᓎᓛᓟᓎᓛᒉᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒉᒯᓕᓞᓜᓑᓎᓛ");
        }

        protected override bool DoWork()
        {
            // perform library specific flush actions
            m_oImp.BackgroundFlush();
            return false;
        }
    }
}
