/*
 * Runs ProxyServiceHost as a Windows service named TotalAgilityLicProxy. Start and stop requests
 * from the service control manager are forwarded to the host inside a logged activity, and
 * disposing the service also disposes the host.
 */
namespace Galtarix.Licensing.TotalAgility.Proxy
{
    using System;
    using System.ComponentModel;
    using System.ServiceProcess;
    using ProxyCommon.Logging;

    public class ProxyWindowsService : ServiceBase
    {
        private static readonly Logger Logger = Logger.GetAssemblyLogger<ProxyWindowsService>();

        private readonly ProxyServiceHost _service;
        private IContainer components;

        public ProxyWindowsService()
        {
            // The host is built with the service object, before any start request arrives.
            _service = new ProxyServiceHost();
            this.InitializeComponent();
        }

        protected override void OnStart(string[] args)
        {
            using (var activity = Logger.StartNewActivity("ServiceStart"))
            {
                try
                {
                    _service.Start();
                }
                catch (Exception ex)
                {
                    // The exception is rethrown after logging, so a failed start is reported to
                    // the service control manager.
                    Logger.LogError("Failed starting service, error:\r\n {0}", ex.ToString());
                    throw;
                }
            }
        }

        protected override void OnStop()
        {
            using (var activity = Logger.StartNewActivity("ServiceStop"))
            {
                try
                {
                    _service.Stop();
                }
                catch (Exception ex)
                {
                    // Stop failures are only logged and never propagate out of OnStop.
                    Logger.LogError("Failed while stopping service, error:\r\n {0}", ex.ToString());
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            if (disposing && this._service != null)
            {
                this._service.Dispose();
            }

            // Base disposal runs last, after the owned host and components are released.
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.ServiceName = "TotalAgilityLicProxy";
        }
    }
}
