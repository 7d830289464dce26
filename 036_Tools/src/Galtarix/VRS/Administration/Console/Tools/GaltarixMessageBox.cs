/*
 * Shows error dialogs and prompts through XtraMessageBox under the application's caption. The
 * overloads funnel down: ShowException builds text from the exception message and calls
 * ShowMessage, which takes the main form as owner, formats any arguments and reaches the final
 * overload. That overload wraps long text, rewrites a leading numeric code as "code - text" and,
 * when the owner Form requires it, marshals the call onto that form's thread.
 */
using System;
using System.Windows.Forms;
using Galtarix.VRS.Administration.Console.Tools.Properties;
using DevExpress.XtraEditors;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public class GaltarixMessageBox
    {
        /// <summary>
        /// Matches XtraMessageBox.Show's owner, text, caption, buttons, icon and default-button
        /// overload, so that method can be passed to Control.Invoke.
        /// </summary>
        private delegate DialogResult ShowMessageCallback(System.Windows.Forms.IWin32Window owner, string text, string caption, System.Windows.Forms.MessageBoxButtons buttons, System.Windows.Forms.MessageBoxIcon icon, MessageBoxDefaultButton defaultButton);
        #region Static Methods


        public static DialogResult ShowException(Object source, System.Exception e)
        {
            return ShowException(source, e, string.Empty, new object[] { });
        }

        public static DialogResult ShowException(Object source, System.Exception e, string msg, params object[] args)
        {
            return ShowException(source, e, msg, MessageBoxButtons.OK, args);
        }

        public static DialogResult ShowException(Object source, System.Exception e, MessageBoxButtons buttons)
        {
            return ShowException(source, e, string.Empty,buttons, new object[] { });
        }

        public static DialogResult ShowException(Object source, System.Exception e, string msg, MessageBoxButtons buttons, params object[] args)
        {
            // Yes/No and Yes/No/Cancel prompts get a question icon and all other button sets get
            // an error icon; the second button is the default here, so for Yes/No it is No.
            return ShowException(source, e, msg, buttons, ((buttons == MessageBoxButtons.YesNo || buttons == MessageBoxButtons.YesNoCancel) ? MessageBoxIcon.Question : MessageBoxIcon.Error), MessageBoxDefaultButton.Button2, args);
        }

        public static DialogResult ShowException(Object source, System.Exception e, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton)
        {
            return ShowException(source, e, string.Empty, buttons, icon, defaultButton, new object[] { });
        }

        public static DialogResult ShowException(Object source, System.Exception e, string msg, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, params object[] args)
        {
            string fmt;
            // With no caller text, an EclipseException shows its message alone, while any other
            // exception is wrapped in the unhandled-exception resource format.
            if (msg == null || msg.Equals(string.Empty))
            {
                fmt = e is EclipseException ? "{0}" : Resources.Ex_UnhandledException;
            }
            else
            {
                fmt = msg;
            }
            // The format receives the exception message as {0}, followed by args from {1} on.
            object[] fmtArgs = new object[(args == null ? 0 : args.Length) + 1];
            fmtArgs[0] = e.Message;
            if (args != null)
                args.CopyTo(fmtArgs, 1);
            // The text is already formatted and no args are passed on, so ShowMessage does not
            // format it again and braces inside the exception message are not read as
            // placeholders.
            return ShowMessage(string.Format(fmt, fmtArgs), buttons, icon, defaultButton);
        }

        public static DialogResult ShowMessage(string msg, params object[] args)
        {
            return ShowMessage(msg, MessageBoxButtons.OK, args);
        }

        public static DialogResult ShowMessage(string msg, MessageBoxButtons buttons, params object[] args)
        {
            return ShowMessage(msg, buttons, ((buttons == MessageBoxButtons.YesNo || buttons == MessageBoxButtons.YesNoCancel) ? MessageBoxIcon.Question : MessageBoxIcon.Error), MessageBoxDefaultButton.Button2, args);
        }

        public static DialogResult ShowMessage(string msg, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, params object[] args)
        {
            // The owner comes from Utilities.GetMainForm; whether it is a Form decides below if
            // the call is marshalled.
            IWin32Window owner = Tools.Utilities.GetMainForm();
            return ShowMessage(owner, msg, buttons, icon, defaultButton, args);
        }


        public static DialogResult ShowMessage(IWin32Window owner, string msg, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, params object[] args)
        {
            var result = msg;
            // Formatting happens only when args are given, so a literal message containing braces
            // passes through unchanged.
            if (args != null && args.Length > 0)
            {
                result = string.Format(result, args);
            }
            string caption = Resources.ApplicationName;

            return ShowMessage(owner, result, caption, buttons, icon, defaultButton);
        }



        public static System.Windows.Forms.DialogResult ShowMessage(System.Windows.Forms.IWin32Window owner,
        string text, string caption, System.Windows.Forms.MessageBoxButtons buttons,
        System.Windows.Forms.MessageBoxIcon icon, System.Windows.Forms.MessageBoxDefaultButton defaultButton)
        {
            string m_text = Tools.Utilities.RefineMessageToMultipleLine(text, 256);
            if (owner is Form)
            {
                Form ownerForm = owner as Form;
                // When called from another thread, the dialog is shown through Invoke on the owner
                // form's thread and the result is unboxed from the returned object.
                if (ownerForm.InvokeRequired)
                {
                    m_text = BuildMessageBasedOnRule(m_text);
                    ShowMessageCallback callback = new ShowMessageCallback(XtraMessageBox.Show);
                    return (DialogResult)ownerForm.Invoke(callback, new object[] { owner, m_text, caption, buttons, icon, defaultButton });
                }
                else
                    return XtraMessageBox.Show(owner, BuildMessageBasedOnRule(m_text), caption, buttons, icon, defaultButton);
            }
            else
                return XtraMessageBox.Show(owner, BuildMessageBasedOnRule(m_text), caption, buttons, icon, defaultButton);
        }

        #region Private Methods

        const string cm_NUMBER_AND_MESSAGE_RULE = "{0} - {1}";
        private static string BuildMessageBasedOnRule(string message)
        {
            // A null message throws here; surrounding whitespace is trimmed before the code is
            // looked for.
            string sMessage = message.Trim();
            string strErrorCode = string.Empty;
            int index = 0;
            string strErrorMessage = string.Empty;
            if (String.Empty != sMessage)
            {
                foreach (char ch in sMessage)
                {
                    // Only the ASCII digits 0 to 9 count toward the code; the first other
                    // character ends it.
                    if (ch < '0' || '9' < ch)
                    {
                        break;
                    }
                    strErrorCode += ch;
                    ++index;
                }
                strErrorMessage = sMessage.Substring(index).Trim();
            }
            // Example: "  404   Not found " trims to "404   Not found", giving code "404" and text
            // "Not found", hence "404 - Not found"; "Not found" has no code and comes back trimmed
            // only; "404" alone gives "404 - ".
            string reuslt = String.Empty == strErrorCode
                                ? sMessage
                                : string.Format(cm_NUMBER_AND_MESSAGE_RULE, strErrorCode, strErrorMessage);
            sMessage = reuslt;
            return reuslt;
        }
        #endregion Private Methods

        #endregion
    }
}
