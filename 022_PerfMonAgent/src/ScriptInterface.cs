/*
 * Page script in BrowserForm calls these methods to cancel, submit, close, open the terms page in
 * a second window, or read the user id and version string. The class must be ComVisible for the
 * WebBrowser control to accept it as ObjectForScripting.
 */
namespace PerfMonAgent
{
    using System;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Security.Permissions;

    [ComVisible(true)]
    [PermissionSet(SecurityAction.Demand, Name = "FullTrust")]
    public class ScriptInterface
    {
        private BrowserForm m_form;
        private BrowserForm m_popupForm;

        public ScriptInterface(BrowserForm form)
        {
            m_form = form;
            m_popupForm = null;
        }

        /// <summary>
        /// Both cancel flags are set before Close, so anything reacting to the form closing already
        /// sees the cancel.
        /// </summary>
        public void Cancel()
        {
            m_form.canceled = true;
            Command.Monitor.EtlProcessor.wasCanceled = true;
            m_form.Close();
        }

        /// <summary>
        /// The argument is ignored. The form is marked not canceled and the page fields are copied
        /// into formData, but the form stays open.
        /// </summary>
        public void UrsaPlusClient(string unused)
        {
            m_form.canceled = false;
            m_form.ReadFormData();
        }

        public void Close()
        {
            m_form.Close();
        }

        public void ShowTermsPopup()
        {
            UriBuilder uri = null;
            try
            {
                uri = new UriBuilder(Properties.Settings.Default.IntakeHost);
                uri.Path = Properties.Settings.Default.IntakeTermsPath;
                
                // The popup is a separate BrowserForm with its own ScriptInterface. Each call
                // replaces m_popupForm, and the popup's UserId and Vernum are null because the Uri
                // constructor sets neither.
                m_popupForm = new BrowserForm(uri.Uri);
                m_popupForm.Width = 730;
                m_popupForm.Height = 715;
                m_popupForm.Show();

                // Set the form's TopMost property to true temporarily to
                // ensure that the form is brought to the front
                m_popupForm.TopMost = true;
                m_popupForm.BringToFront();
                m_popupForm.TopMost = false;
            }
            catch (Exception ex)
            {
                Utility.Logging.ReportException(ex);
            }
            
        }

        public string UserId()
        {
            return m_form.UserId;
        }

        public string Vernum()
        {
            return m_form.Vernum;
        }
    }
}
