/*
 * Shows modal task dialogs for connector error codes and for file-lock situations. All of them go
 * through one private ShowTaskDialog helper, which sets an information icon, enables hyperlinks,
 * shows an OK button and parents the dialog to the main application window. The lock dialogs fill
 * localized resource strings with the file name, the lock owner and the lock time converted to
 * local time. A hyperlink clicked in any of these dialogs is opened through the shell.
 */
using System;
using AppHomeInterop.Resources;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows;
using CollaborationUtils;
using TD = Autodesk.Windows.TaskDialog;
using System.Diagnostics;
using System.IO;

namespace CollaborationInterop
{
    public class SharedUI
    {
        public static void ShowDesktopConnectorErrorDialog(ReturnCode errCode)
        {
            // Codes at or below Success and at or above InternalError are ignored. Only codes
            // strictly between them can show a dialog, and a code without a case below shows
            // nothing.
            if ((errCode <= ReturnCode.Success || errCode >= ReturnCode.InternalError)) return;

            ErrorInfo? errInfo = null;
            switch (errCode)
            {
                case ReturnCode.DesktopConnectorApiRequiresUpdateError:
                    errInfo = ErrorMessagesResouces.DesktopConnectorApiRequiresUpdateMessage;
                    break;
                // The forced and the ordinary update-required errors share one message.
                case ReturnCode.DesktopConnectorForcedUpdateError:
                case ReturnCode.DesktopConnectorRequiresUpdateError:
                    errInfo = ErrorMessagesResouces.DesktopConnectorRequireUpdateMessage;
                    break;
                case ReturnCode.DesktopConnectorNotRunningError:
                    errInfo = ErrorMessagesResouces.DesktopConnectorNotRunningMessage;
                    break;
                case ReturnCode.DesktopConnectorNotInstalledError:
                    errInfo = ErrorMessagesResouces.DesktopConnectorNotInstalledMessage;
                    break;
                case ReturnCode.DesktopConnectorApiError:
                    errInfo = ErrorMessagesResouces.DesktopConnectorApiErrorMessage;
                    break;
                case ReturnCode.NoInternetConnectionError:
                    errInfo = ErrorMessagesResouces.NoInternetConnectionErrorMessage;
                    break;
                default:
                    break;
            }

            if (errInfo is not null)
            {
                // The help link goes into the footer as an anchor, and the error text becomes the
                // main instruction with empty content. EnableHyperlinks makes the anchor
                // clickable, and the callback handles the click.
                string hyperlink = $"<a href=\"{errInfo.HelpLink}\">{errInfo.HelpText}</a>";
                ShowTaskDialog(errInfo.Title, errInfo.Text, "", hyperlink, TaskDialogCommonButtons.Ok);
            }
        }

        public static void ShowDialogLockByMeOnOtherLocation(string filePath, string lockOwner, DateTime lockTime)
        {
            var title = strings.TASKDIALOG_TITLE_LOCKEDBYME;
            var mainInstruction = string.Format(strings.TASKDIALOG_MAININSTRUCTION_LOCKEDBYME, lockOwner);
            // The time here is formatted with the culture from ResourceUtil, whereas
            // ShowDialogLockByOthers uses the current thread culture.
            var contentText = string.Format(strings.TASKDIALOG_CONTENTTEXT_LOCKEDBYME,
                Path.GetFileName(filePath), lockOwner,
                lockTime.ToLocalTime().ToString(ResourceUtil.GetCultureInfo()));

            ShowTaskDialog(title, mainInstruction, contentText, "", TaskDialogCommonButtons.Ok);
        }

        public static void ShowDialogLockByOthers(string filePath, string lockOwner, DateTime lockTime)
        {
            var title = strings.TASKDIALOG_TITLE_LOCKEDBYOTHER;
            var mainInstruction = strings.TASKDIALOG_MAININSTRUCTION_LOCKEDBYOTHER;
            var mainContent = string.Format(strings.TASKDIALOG_CONTENTTEXT_LOCKEDBYOTHER,
                lockOwner, Path.GetFileName(filePath), lockTime.ToLocalTime().ToString());

            ShowTaskDialog(title, mainInstruction, mainContent, "", TaskDialogCommonButtons.Ok);
        }

        public static void ShowDialogLockError(string filePath)
        {
            var title = strings.TASKDIALOG_TITLE_CANNOTLOCK;
            var mainInstruction = strings.TASKDIALOG_MAININSTRUCTION_CANNOTLOCK;
            // Only the file name, not the full path, appears in the message.
            var mainContent = string.Format(strings.TASKDIALOG_CONTENTTEXT_CANNOTLOCK, Path.GetFileName(filePath));

            ShowTaskDialog(title, mainInstruction, mainContent, "", TaskDialogCommonButtons.Ok);
        }

        /// <summary>
        /// Returns the id of the last button clicked, read after Show returns, or 0 when the
        /// callback saw no button click. The callers in this class ignore the result.
        /// </summary>
        private static int ShowTaskDialog(string sTitle, string sMainInstruction, string sContentText, string sFooterText,
            TaskDialogCommonButtons buttons)
        {
            int tdResult = 0;
            TD dialog = new()
            {
                AllowDialogCancellation = false,
                WindowTitle = sTitle,
                Width = 200,
                EnableHyperlinks = true,
                UseCommandLinks = true,
                MainIcon = TaskDialogIcon.Information,
                MainInstruction = sMainInstruction,
                ContentText = sContentText,
                FooterText = sFooterText,
                CommonButtons = buttons,
                Callback = (atd, args, o) =>
                {
                    if (args.Notification == TaskDialogNotification.HyperlinkClicked)
                    {
                        // UseShellExecute is needed so that the link is handed to the default
                        // handler rather than started as an executable.
                        System.Diagnostics.Process.Start(new ProcessStartInfo { UseShellExecute = true, FileName = args.Hyperlink });
                    }
                    else if (args.Notification == TaskDialogNotification.ButtonClicked)
                    {
                        tdResult = args.ButtonId;
                    }
                    // Returning false leaves the dialog's default handling of every notification
                    // in place.
                    return false;
                }
            };

            dialog.Show(Application.MainWindow.Handle);

            return tdResult;
        }
    }
}
