using System;
using System.Threading;
using System.Windows.Forms;
using System.Text.RegularExpressions;
using System.Runtime.InteropServices;

using System.Collections.Generic;
using System.IO;
using System.Xml;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;

using Galtarix.ACSBST;
using Galtarix.AscentCapture.UserInterface;
using Galtarix.PFCapture;

namespace Galtarix.AscentCapture.ReportViewer
{
	public class ReportViewerMain
	{
		private static string sm_strBoostPwd = "<BOOST_PASSWORD>";

		#region Console Methods
		private const uint ATTACH_PARENT_PROCESS = 0x0ffffffff;

		[DllImport("kernel32.dll", SetLastError = true)]
		static extern bool AttachConsole(uint dwProcessId);
		[DllImport("kernel32.dll")]
		static extern bool FreeConsole();
		#endregion

		/// <summary>
		/// The main entry point for the applicatiion.
		/// </summary>
		[STAThread]
		static void Main(string[] strArgArray)
		{
			bool bInteractive = true;
			// Command-line mode needs all three switches in exactly this order, as arguments 0 to
			// 2. The \b stops "-tx" from matching the -t switch, but the switch names are not
			// anchored at the start of the argument.
			if (strArgArray.Length >= 3 &&
				Regex.IsMatch(strArgArray[0], @"[-/]DeleteStats\b", RegexOptions.IgnoreCase) &&
				Regex.IsMatch(strArgArray[1], @"[-/]RemainDay\b", RegexOptions.IgnoreCase) &&
				Regex.IsMatch(strArgArray[2], @"[-/]t\b", RegexOptions.IgnoreCase)
				)
				bInteractive = false;

			if (bInteractive)
			{
				Application.EnableVisualStyles();
				Application.DoEvents();
			}
			else
			{
				// In command-line mode, Console output goes to the parent's console. The return
				// value is ignored, so running with no parent console just writes nowhere.
				AttachConsole(ATTACH_PARENT_PROCESS);
			}

			// Apply the culture per the configuration setting here so that
			// recursive calls to AscentInfo.GetCultureInfoName() work.
			AscentInfo.SetThreadUILanguage(Thread.CurrentThread);

			// The splash screen is always suppressed in command-line mode, even without -nologo.
			bool bNoLogo = Regex.IsMatch(Environment.CommandLine, @"[-/]nologo", RegexOptions.IgnoreCase) || !bInteractive;

			ACSBST.IBst oBoost = null;
			try
			{
				// Secure the application before the UI is displayed
				oBoost = new CBstClass();
				// oBoost.Init and Boost run before any UI is shown. If the constructor throws,
				// oBoost is still null and the finally block skips Cleanup.
				oBoost.Init(ref sm_strBoostPwd);
				oBoost.Boost();

				using (SplashForm frmSplash = new SplashForm())
				{
					if (!bNoLogo)
					{
						frmSplash.EnableAutoClose = false; // b37269
						frmSplash.Show();
						Application.DoEvents();
					}

					using (ReportViewerForm frmMain = new ReportViewerForm())
					{
						if (bInteractive)
						{
							// Discover the reports in the Reports folder
							LoadReportList(frmMain);
						}

						// Check to see if the user has rights
						using (ProfileCapture oUserProfiles = new ProfileCapture())
						{
							try
							{
								// The splash is hidden before sign-in, so a login prompt is not
								// drawn underneath it.
								frmSplash.Hide();

								string strUserID = null;
								string strPwd = null;
								if (!bInteractive)
								{
									// User and password must be arguments 3 and 4. A missing
									// argument gives "". A present argument that does not match
									// the pattern gives an empty group value, "". Quoted values
									// keep any spaces inside the quotes.
									strUserID = (strArgArray.Length > 3 ? Regex.Match(strArgArray[3], @"[-/]u[:=](""(?<u>.*?)""|(?<u>\S*))$", RegexOptions.IgnoreCase).Groups["u"].Value : "");
									strPwd = (strArgArray.Length > 4 ? Regex.Match(strArgArray[4], @"[-/]p[:=](""(?<p>.*?)""|(?<p>\S*))$", RegexOptions.IgnoreCase).Groups["p"].Value : "");
								}

								if (!ValidateUser(oUserProfiles, frmMain, bInteractive, strUserID, strPwd))
								{
									return;
								}

								if (bInteractive)
								{
									// Run the app when all pre-process code has completed and all exceptions handled
									Application.Run(frmMain);
								}
								else
								{
									bool IsValidParameters = true;
									string strInvalidParameerFormat = ReportViewerRes.LoadString("InvalidParamer");

									string strRemainDay = Regex.Match(strArgArray[1], @"[-/]RemainDay[:=](""(?<RemainDay>.*?)""|(?<RemainDay>\S*))$", RegexOptions.IgnoreCase).Groups["RemainDay"].Value;
									string strtime = Regex.Match(strArgArray[2], @"[-/]t[:=](""(?<t>.*?)""|(?<t>\S*))$", RegexOptions.IgnoreCase).Groups["t"].Value;
									// These defaults are used when NumRecords or StepRecords are
									// absent. If an argument is present but does not parse,
									// TryParse sets the value to 0 rather than keeping the
									// default.
									int nNumRecords = 2;
									int nStepRecords = 5;

									Console.WriteLine("");

									int nRemainDay = 0, nt = 0;
									// Negative values and values that are not numbers are
									// rejected. Both arguments are checked before returning, so
									// every bad argument gets reported.
									if (!int.TryParse(strRemainDay, out nRemainDay) || nRemainDay < 0)
									{
										Console.WriteLine(string.Format(strInvalidParameerFormat, "RemainDay", strRemainDay));
										IsValidParameters = false;
									}

									if (!int.TryParse(strtime, out nt) || nt < 0)
									{
										Console.WriteLine(string.Format(strInvalidParameerFormat, "t", strtime));
										IsValidParameters = false;
									}

									if (strArgArray.Length > 5)
									{
										int.TryParse(Regex.Match(strArgArray[5], @"[-/]NumRecords[:=](""(?<NumRecords>.*?)""|(?<NumRecords>\S*))$", RegexOptions.IgnoreCase).Groups["NumRecords"].Value, out nNumRecords);
									}

									if (strArgArray.Length > 6)
									{
										int.TryParse(Regex.Match(strArgArray[6], @"[-/]StepRecords[:=](""(?<StepRecords>.*?)""|(?<StepRecords>\S*))$", RegexOptions.IgnoreCase).Groups["StepRecords"].Value, out nStepRecords);
									}
									
									if (!IsValidParameters)
									{
										return;
									}

									// Calculate the datetime, old data older than this should be deleted.
									DateTime dtmThrough;
									DateTime now = DateTime.Now;
									now = now.Date;

									// StatsData.DeleteThrough(through) will delete data before through
									// now-nRemainDay = will be deleted, so should change to now-(nRemainDay-1) = will remain
									now = now.AddDays(-nRemainDay + 1);
									dtmThrough = now.AddMilliseconds(-1);

									StatsData oStatsData = new StatsData();
									oStatsData.DeleteThrough(null, dtmThrough, nt, nNumRecords, nStepRecords);
								}
							}
							catch (System.Runtime.InteropServices.COMException ce)
							{
								// Handle this specific error here so the message box does not
								// show up with every other Report. Then let the outer catch
								// handle other errors.
								if (ReportViewerRes.IsDatabaseNotInstalledError(ce))
								{
									ReportViewerRes.ShowDatabaseNotInstalledError(ce, bInteractive);
								}
								else
								{
									// Any other COM error goes to the outer catch and is reported
									// as an application error.
									throw;
								}
							}
						}
					}
				}

				return;
			}
			catch (System.Exception ex)
			{
				ReportViewerRes.ShowApplicationError(ex, bInteractive);
			}
			finally
			{
				oBoost?.Cleanup();
				if (oBoost != null && Marshal.IsComObject(oBoost))
				{
					Marshal.ReleaseComObject(oBoost);
				}

				if (!bInteractive)
				{
					FreeConsole();
				}
			}
		}

		#region Helper Methods
		private static void LoadReportList(ReportViewerForm frmMain)
		{
			string strReportsPath = GetReportsPath();

			// Read the language map file which contains the English names for all localized report names.
			// This will be used to override the file names on disk.

			DataElement oLanguageMapFile = new DataElement();
			List<DataElement> oReportElements = new List<DataElement>();

			// The language map is optional. Without it, report titles come only from the file
			// names.
			string strXMLFilePath = strReportsPath + @"\LanguageMap.xml";
			Dictionary<string, string> oReportMapping = new Dictionary<string, string>();

			if (File.Exists(strXMLFilePath))
			{
				oLanguageMapFile.LoadFromFile(strXMLFilePath, ValidationType.None);
			}

			if (!oLanguageMapFile.IsNull())
			{
				oReportElements = oLanguageMapFile.FindAllChildElementsByName("Report");

				foreach (DataElement oReportElement in oReportElements)
				{
					DataElement oEnglishNameElement = oReportElement.FindChildElementByName("EnglishName");
					DataElement oNativeNameElement = oReportElement.FindChildElementByName("NativeName");

					// Dictionary.Add throws on a duplicate EnglishName. If a Report element lacks
					// either child element, this line fails as well. The outer catch then reports
					// the failure and stops the whole load.
					oReportMapping.Add(oEnglishNameElement.ElementText, oNativeNameElement.ElementText);
				}
			}

			string[] strReportsArray = Directory.GetFiles(strReportsPath);
			foreach (string strReportFile in strReportsArray)
			{
				// Screen the files for the rpt format
				if (strReportFile.EndsWith(".rpt", StringComparison.CurrentCultureIgnoreCase))
				{
					// Title is the file name stripped of any path and extension
					string strTitle = new FileInfo(strReportFile).Name;
					// The length of ".rpt" is 4. The EndsWith check above guarantees that suffix
					// is present.
					strTitle = strTitle.Substring(0, strTitle.Length - 4);

					// Replace the file name (Title) with the value from the language map file.
					if (oReportMapping.ContainsKey(strTitle))
					{
						strTitle = oReportMapping[strTitle];
					}

					// Replace the file name (Title) with the report title
					for (int i = 0; i < strTitle.Length; ++i)
					{
						if (!char.IsNumber(strTitle[i]))
						{
							strTitle = strTitle.Substring(i);
							break;
						}
					}
					strTitle = strTitle.Trim();

					try
					{
						// The inner catch swallows IO errors from a bad report so the remaining
						// reports still load. Only the Crystal assembly failure is rethrown, to be
						// reported by the outer catch.
						try
						{
							// Create a report instance so the properties can be read
							using (ACReport oReport = new ACReport(strReportFile))
							{
								frmMain.AddReport(strReportFile, strTitle, oReport.ReportTitle, oReport.Description, oReport.DateRangeTitle);
							}
						}
						catch (System.IO.IOException oException)
						{
							// For some reason when the assemblies aren't available (possibly due to buggy Crystal deployment
							// or missing files) the report is still loaded but without data.
							// Therefore, we check the exception message for the presence of one of the Crystal assemblies.
							// If present, something horrible happened, and we display the message. Otherwise, we
							// ignore the exception (incorrect reports) and continue.
							if (oException.Message.IndexOf("CrystalDecisions.Windows.Forms") >= 0)
							{
								throw;
							}
						}
					}
					catch (System.Exception oException)
					{
						ReportViewerRes.ShowLoadReportError(strReportFile, oException);
					}
				}
			}
		}

		private static string GetReportsPath()
		{
			// Reports folder contains reports in 'en'
			// Use the report en-US if we can't find the report for current-culture if the user-culture is 'en-US' but the system-culture is not
			string strReportsPath;

			// On Build guide the user may be logged in using an 'en-US' user-culture but the system-culture (current-culture) may be different from 'en-US'
			// Each time we need to consider this difference for different tasks (e.g. printing errors and finding reports)

			// Prefer the current-culture when attempting to find reports
			string strCurrentCulture = AscentInfo.GetCultureInfoName();
			string strLanguagePackPath= AscentInfo.FindLanguagePackPath(strCurrentCulture);

			if (!string.IsNullOrEmpty(strLanguagePackPath))
			{
				// A language pack folder for the current culture is used when one exists.
				// Otherwise the reports folder under the program directory is used.
				strReportsPath = string.Format(@"{0}\{1}\Reports", AscentInfo.ExePath, strLanguagePackPath);
			}
			else
			{
				strReportsPath = string.Format(@"{0}\Reports", AscentInfo.ExePath);
			}

			// Under a debugger, a reports folder two levels above the working directory is used if
			// present. The culture folder is tried first, then "en".
			if (System.Diagnostics.Debugger.IsAttached)
			{
				string strDevReportsPath = string.Format(@"..\..\{0}\Reports", strCurrentCulture);
				if (!Directory.Exists(strDevReportsPath))
				{
					strDevReportsPath = @"..\..\en\Reports";
				}
				
				if (Directory.Exists(strDevReportsPath))
				{
					strReportsPath = Path.GetFullPath(strDevReportsPath);
				}
			}
			return strReportsPath;
		}

		private static bool ValidateUser(ProfileCapture oUserProfiles, ReportViewerForm frmMain, bool bInteractive, string strUserID = null, string strPwd = null)
		{
			// (b37019) When running interactively, set a flag to prompt for login if necessary.
			// When running non-inetractively (i.e. from a command line), don't prompt so that
			// we can run the report viewer in a scripted way.
			oUserProfiles.InitProfileCapture();
			bool bCanPrompt = bInteractive;
			if (oUserProfiles.ValidateUser(bCanPrompt,strUserID,strPwd))
			{
				// The open right on batch classes is the minimum needed to view reports. The add
				// right marks admin rights.
				if (oUserProfiles.HasRight(TableType.ttBatchClass, ProfileRight.prOpen.ToString("d")))
				{
					frmMain.HasAdminRights = oUserProfiles.HasRight(TableType.ttBatchClass, ProfileRight.prAdd.ToString("d"));
					// Deleting statistics from the command line needs admin rights. Without them,
					// sign-in counts as failed and the refusal is logged.
					if (!bInteractive && !frmMain.HasAdminRights)
					{
						// (b38099) not Admin, then write Login failed into log and return.
						ReportViewerRes.LogMessage(ReportViewerRes.LoadString("NoRights"), 0, 0);
						return false;
					}
					return true;
				}
				else
				{
					if (bInteractive)
					{
						ReportViewerRes.ShowNoRightsError();
					}
					else
					{
						// Because this app may be running non-interactive, the error will not show,
						// so write the error to nqlog. (b38099)
						ReportViewerRes.LogMessage(ReportViewerRes.LoadString("NoRights"), 0, 0);
					}
				}
			}
			else
			{
				if (!bInteractive)
				{
					// (b38099) Write the error to nqlog.
					ReportViewerRes.LogMessage(ReportViewerRes.LoadString("LoginFailed"), 0, 0);
				}
			}
			// Every path that does not return true ends here with false, which makes Main exit
			// without running anything.
			return false;
		}
		#endregion
	}
}
