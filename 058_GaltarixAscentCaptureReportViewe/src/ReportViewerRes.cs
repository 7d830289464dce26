/*
 * Turns resource strings into localized message boxes and log entries for the report viewer.
 * Strings are looked up by name or numeric ID through a new resource manager instance on each
 * call. Every box goes through one ShowMessage overload, captioned with ApplicationTitle. The
 * exception handlers follow one order: build text from a resource, write the full exception text
 * to CaptureLog with the error ID and the DorvolinException error, then show only the short
 * message. A box is skipped only when bInteractive is false.
 */
using System;
using System.Diagnostics;
using System.Resources;
using System.Text;
using System.Windows.Forms;

using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;
using System.IO;
using System.Runtime.InteropServices;

namespace Galtarix.AscentCapture.ReportViewer
{
	public class ReportViewerRes : DorvolinResourceManager
	{
		/// <summary>
		/// Module tag given to every DorvolinException built here, so the logged error structure is
		/// tagged with this module.
		/// </summary>
		private static readonly string cm_strModuleID = @"RPTVIEW";

		public ReportViewerRes()
			: base("Galtarix.AscentCapture.ReportViewer.ReportViewerRes")
		{
		}

		/// <summary>
		/// Numeric resource IDs used both as LoadString(int) keys and as the error number written
		/// to the log, so each value must match an entry in the resource table.
		/// </summary>
		private enum ErrorMessageIDs
		{
			UnknownApplicationError = 101,
			ParameterMissing = 102,
			AllStatsDeleted = 103,
			StatsDeletedThru = 104,
			DisplayReportError = 105,
			LoadReportError = 106
		}

		public enum HelpIDs
		{
			// Note: When you add another help id, make sure to add a Related Topic to the IDH_Main.dsp file
			AboutBoxForm						= 135302,
			ZoomForm							= 56257,
			GoToForm							= 56258,
			ParametersForm						= 56259,
			FindForm							= 56260,
			SelectReportForm					= 56261,
			DeleteStatsForm						= 56262,
			ReportViewerForm					= 135302,
		}
		
		/// <summary>
		/// Built on every read, replacing {ProductName}; it serves as every message box caption and
		/// as the static application name used elsewhere.
		/// </summary>
		public static string ApplicationTitle
		{
			get
			{
				return ReplaceProductTokens("{ProductName} Report Viewer");
			}
		}

		public static string InsertCDTitle
		{
			get
			{
				return LoadString("InsertCDTitle");
			}
		}

		public static string InsertCDMessage
		{
			get
			{
				return LoadString("InsertCDMessage");
			}
		}
		public static string ZoomFormTitle
		{
			get
			{
				return LoadString("ZoomFormTitle");
			}
		}

		public static string ZoomFormLabel
		{
			get
			{
				return LoadString("ZoomFormLabel");
			}
		}

		public static string GoToFormTitle
		{
			get
			{
				return LoadString("GoToFormTitle");
			}
		}

		public static string GoToFormLabel
		{
			get
			{
				return LoadString("GoToFormLabel");
			}
		}

		#region Error Message Methods

		/// <summary>
		/// The resource name is the prefix plus the enum's integer value, so a range value of 2
		/// loads "DateRangeDesc2"; each enum member needs a matching resource.
		/// </summary>
		internal static string GetDateRangeDescription(DateRangeItem.DateRangeEnum eRangeType)
		{
			return LoadString(@"DateRangeDesc" + ((int)eRangeType).ToString());
		}

		/// <summary>
		/// Button2 is No, so pressing Enter declines the delete.
		/// </summary>
		public static DialogResult ShowConfirmDeleteQuestion()
		{
			return ShowMessage(LoadString("ConfirmDelete"), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
		}

		/// <summary>
		/// The date is shown with the current culture's short date format.
		/// </summary>
		public static DialogResult ShowConfirmDeleteThroughQuestion(DateTime dtmThrough)
		{
			StringBuilder oMessage = new StringBuilder();
			oMessage.AppendFormat(LoadString("ConfirmDeleteThrough"), dtmThrough.ToShortDateString());
			return ShowMessage(oMessage.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2);
		}

		public static DialogResult ShowMissingComponentsQuestion()
		{
			return ShowMessage(LoadString("MissingComponents"), MessageBoxButtons.YesNo, MessageBoxIcon.Question);
		}

		public static DialogResult ShowSearchTextNotFoundWarning()
		{
			return ShowMessage(LoadString("SearchTextNotFound"), MessageBoxIcon.Exclamation);
		}

		public static DialogResult ShowExportComplete()
		{
			return MessageBox.Show(LoadString("ExportComplete"), LoadString("ExportDialogTitle"), MessageBoxButtons.OK, MessageBoxIcon.Information);
		}

		/// <summary>
		/// Masking with 0x7FFF keeps only the low 15 bits, so the severity and facility bits are
		/// ignored; for example 0x8004102C &amp; 0x7FFF gives 0x102C, which is 4140 and matches.
		/// </summary>
		public static bool IsDatabaseNotInstalledError(COMException oComException)
		{
			// Strip the severity from the error code mask.
			int nErrorCode = oComException.ErrorCode & 0x7FFF;

			return nErrorCode == 4140;
		}

		/// <summary>
		/// The error is always logged, even when no box can be shown; non-interactive callers get
		/// OK back without any UI.
		/// </summary>
		public static DialogResult ShowDatabaseNotInstalledError(COMException oComException, bool bInteractive)
		{
			// This error's ID is 4140.
			int nError = 4140;

			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oComException);
			LogMessage(oComException.Message, nError, oDorvolinException.Error);
			
			if (bInteractive)
			{
				// Show the message. (b37287) Display a specific message if we got the error because the DB isn't installed.
				return ShowMessage(oComException.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			else
			{
				return DialogResult.OK;
			}
		}
	
		/// <summary>
		/// The log gets the full exception text (type, message and stack) while the box shows only
		/// the message, both after the resource heading and a blank line.
		/// </summary>
		public static DialogResult ShowApplicationError(Exception oException, bool bInteractive = true)
		{
			int nError = (int) ErrorMessageIDs.UnknownApplicationError;
			string strMessage = LoadString(nError) + Environment.NewLine + Environment.NewLine;

			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oException);
			LogMessage(strMessage + oException.ToString(), nError, oDorvolinException.Error);
			
			if (bInteractive)
			{
				return ShowMessage(strMessage + oException.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			else
			{
				return DialogResult.OK;
			}
		}

		public static DialogResult ShowNoRightsError()
		{
			return ShowErrorMessage(@"NoRights");
		}

		public static DialogResult ShowNoAdminRightsError()
		{
			return ShowErrorMessage(@"NoAdminRights");
		}

		/// <summary>
		/// Unlike the other error helpers this always shows a box and lets the caller choose the
		/// buttons, returning the user's choice.
		/// </summary>
		public static DialogResult ShowReportError(string strReportName, Exception oException, MessageBoxButtons eButtons)
		{
			int nError = (int)ErrorMessageIDs.DisplayReportError;
			string strMessage = string.Format(LoadString(nError), strReportName) +  Environment.NewLine + Environment.NewLine;

			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oException);
			LogMessage(strMessage + oException.ToString(), nError, oDorvolinException.Error);
			
			return ShowMessage(strMessage + oException.Message, eButtons, MessageBoxIcon.Error);
		}

		/// <summary>
		/// Shows a box even in non-interactive runs; the report loading path that uses it runs only
		/// interactively.
		/// </summary>
		public static void ShowLoadReportError(string strReportName, Exception oException)
		{
			int nError = (int)ErrorMessageIDs.LoadReportError;
			string strMessage = string.Format(LoadString(nError), strReportName) + Environment.NewLine + Environment.NewLine;

			DorvolinException oDorvolinException = new DorvolinException(cm_strModuleID, oException);
			LogMessage(strMessage + oException.ToString(), nError, oDorvolinException.Error);

			ShowMessage(strMessage + oException.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
		}

		public static DialogResult ShowInvalidValueError(decimal nMinimum, decimal nMaximum)
		{
			string strError = string.Format(LoadString(@"InvalidValueError"), nMinimum.ToString(), nMaximum.ToString());
			return ShowMessage(strError, MessageBoxIcon.Error);
		}

		public static DialogResult ShowDateRangeInvalidError()
		{
			return ShowErrorMessage(@"DateRangeInvalid");
		}

		/// <summary>
		/// Logs without any box and with a Crystal error of 0; the format resource takes the report
		/// name and the parameter name.
		/// </summary>
		public static void LogParameterMissing(string strReportName, string strParamaterName)
		{
			int nError = (int)ErrorMessageIDs.ParameterMissing;
			LogMessage(string.Format(LoadString(nError), strReportName, strParamaterName), nError, 0);
		}

		public static void LogStatsDeleted()
		{
			int nError = (int)ErrorMessageIDs.AllStatsDeleted;
			LogMessage(LoadString(nError), nError, 0);
		}

		public static void LogStatsDeletedThrough(DateTime dtmThrough)
		{
			int nError = (int)ErrorMessageIDs.StatsDeletedThru;
			StringBuilder oMessage = new StringBuilder();
			oMessage.AppendFormat(LoadString(nError), dtmThrough.ToShortDateString());
			LogMessage(oMessage.ToString(), nError, 0);
		}

		#endregion

		/// <summary>
		/// A fresh ReportViewerRes is built for each lookup, so no instance state is kept between
		/// calls.
		/// </summary>
		internal static string LoadString(string strName)
		{
			ReportViewerRes oResources = new ReportViewerRes();
			return oResources.GetString(strName);
		}

		internal static string LoadString(int nID)
		{
			ReportViewerRes oResources = new ReportViewerRes();
			return oResources.GetString(nID);
		}

		/// <summary>
		/// Every other ShowMessage overload ends here, which is why every box shares the
		/// ApplicationTitle caption.
		/// </summary>
		private static DialogResult ShowMessage(string strMsg, MessageBoxButtons oButtons, MessageBoxIcon oIcon, MessageBoxDefaultButton oButton)
		{
			return MessageBox.Show(strMsg, ApplicationTitle, oButtons, oIcon, oButton);
		}

		private static DialogResult ShowMessage(string strMsg, MessageBoxButtons oButtons, MessageBoxIcon oIcon)
		{
			return ShowMessage(strMsg, oButtons, oIcon, MessageBoxDefaultButton.Button1);
		}

		private static DialogResult ShowMessage(string strMsg, MessageBoxIcon oIcon)
		{
			return ShowMessage(strMsg, MessageBoxButtons.OK, oIcon);
		}

		private static DialogResult ShowErrorMessage(string strResourceName)
		{
			return ShowMessage(LoadString(strResourceName), MessageBoxIcon.Error);
		}

		internal static void LogMessage(string strMsg, int nErr, int nCrystalErr)
		{
			// (v2.0 b37287) Update the method to use the function that takes an error structure instead of an error code as a parameter.
			// This allows us to pick up the Crystal error as well.

			CaptureLog oLog = new CaptureLog();

			// Fallback name taken from the caller's frame, used if the stack trace parsing below
			// fails or finds fewer than two pieces.
			string sFunctionName = new StackFrame(1, true).ToString();
			try
			{
				// Skips this method's frame, splits the caller trace on tabs and keeps the second
				// piece without its first three characters; any exception, such as a piece shorter
				// than three characters, is swallowed and the fallback stays.
				string[] strAry = (new StackTrace(1).ToString()).Trim().Split('\t');
				if (strAry.Length > 1)
				{
					sFunctionName = strAry[1].Trim().Substring(3);
				}
			}
			catch (Exception)
			{
			}
			// Remove line terminators with specific methods so the nqlog will not show extra CR-CR-LF character
			oLog.LogError(sFunctionName, 0, 0, nErr, nCrystalErr, 0, strMsg.Replace(Environment.NewLine, string.Empty));
		}

		/// <summary>
		/// Appends one line of the form "yyyy-MM-dd HH:mm:ss, text" to the given file, creating it
		/// if needed; any write failure is ignored, so logging never interrupts the delete run.
		/// </summary>
		internal static void LogDeleteStats(string strLogFile, string strLog)
		{
			try
			{
				using (StreamWriter sw = new StreamWriter(strLogFile, true))
				{
					sw.WriteLine(string.Format(@"{0}, {1}", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), strLog));
				}
			}
			catch
			{
			}
		}
	}
}
