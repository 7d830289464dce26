using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using CrystalDecisions.Windows.Forms;
using Galtarix.AscentCapture.ReportViewer;


namespace ReportViewer.Tests
{
	/// <summary>
	/// Runs the report viewer from its start (ReportViewerMain.Main) on a UI thread of the test and
	/// plays a script: each step waits until it is ready (a dialog of a type shown, or the main window
	/// idle with its pages) and then acts on the UI thread. Message boxes are answered as they come
	/// (the next queued answer, else Yes or OK) and their texts kept.
	/// </summary>
	public class Viewer : MarshalByRefObject
	{
		public readonly List<string> Messages = new List<string>();
		/// <summary>What the program wrote to the console.</summary>
		public string Output;
		public readonly Queue<DialogResult> Answers = new Queue<DialogResult>();
		private readonly List<KeyValuePair<Func<bool>, Action>> m_oSteps = new List<KeyValuePair<Func<bool>, Action>>();

		/// <summary>Waits for a shown form whose type has the name (one that no earlier step acted on), then acts on it.</summary>
		public Viewer When(string strFormType, Action<Form> oAction)
		{
			m_oSteps.Add(new KeyValuePair<Func<bool>, Action>(() => Shown(strFormType) != null, () =>
			{
				Form frmShown = Shown(strFormType);
				frmShown.Tag = "played";
				oAction(frmShown);
			}));
			return this;
		}

		/// <summary>Waits until the main window is alone on screen (and its report has its pages, and its controls follow them), then acts on it.</summary>
		public Viewer Idle(Action<ReportViewerForm> oAction, bool bWithPages = true)
		{
			// Alone for a few ticks in a row, so that the dialog last closed has returned to its caller.
			int nQuietTicks = 0;
			m_oSteps.Add(new KeyValuePair<Func<bool>, Action>(() =>
			{
				ReportViewerForm frmMain = Shown(typeof(ReportViewerForm).Name) as ReportViewerForm;
				bool bIdle = frmMain != null && Application.OpenForms.Cast<Form>().Count(f => f.Visible) == 1 && (!bWithPages || (Field<int>(frmMain, "m_nLastPageNumber") > 0 && !Field<System.Windows.Forms.Timer>(frmMain, "tmrReportPending").Enabled));
				nQuietTicks = bIdle ? nQuietTicks + 1 : 0;
				return nQuietTicks >= 6;
			}, () => oAction((ReportViewerForm)Shown(typeof(ReportViewerForm).Name))));
			return this;
		}

		/// <summary>What the steps of Do noted.</summary>
		public readonly List<string> Seen = new List<string>();

		/// <summary>
		/// A step named by text, for a viewer in another domain: on a form of the type, "logon"
		/// (user, password), "select" (report title) or "cancel"; on the idle main window (type
		/// null), "click" (menu item), "admin" (notes whether the user is an administrator) or "close".
		/// </summary>
		public Viewer Do(string strFormType, string strAction, params string[] astrArgs)
		{
			Action<Form> oAction = f =>
			{
				switch (strAction)
				{
					case "logon":
						Field<TextBox>(f, "m_txtUser").Text = astrArgs[0];
						Field<TextBox>(f, "m_txtPassword").Text = astrArgs[1];
						f.DialogResult = DialogResult.OK;
						break;
					case "select":
						Select(f, astrArgs[0]);
						break;
					case "cancel":
						Find<Button>(f, "cmdCancel").PerformClick();
						break;
					case "click":
						Click(f, astrArgs[0]);
						break;
					case "admin":
						Seen.Add("admin " + ((ReportViewerForm)f).HasAdminRights);
						break;
					default:
						f.Close();
						break;
				}
			};
			return strFormType == null ? Idle(oAction, false) : When(strFormType, oAction);
		}

		private static Form Shown(string strFormType)
		{
			return Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && f.GetType().Name == strFormType && f.Tag == null);
		}

		/// <summary>
		/// A viewer in an application domain of its own whose assemblies are not shadow-copied, so
		/// that the native stand-ins beside them are found; strBase: its program folder (this
		/// test's output by default).
		/// </summary>
		public static Viewer InOwnDomain(string strBase = null)
		{
			AppDomainSetup oSetup = new AppDomainSetup { ApplicationBase = strBase ?? AppDomain.CurrentDomain.BaseDirectory, ShadowCopyFiles = "false" };
			AppDomain oDomain = AppDomain.CreateDomain("viewer" + Guid.NewGuid().ToString("N"), null, oSetup);
			return (Viewer)oDomain.CreateInstanceAndUnwrap(typeof(Viewer).Assembly.FullName, typeof(Viewer).FullName);
		}

		/// <summary>Runs the program's Main with the arguments; fails when a step fails or the script does not end in a minute.</summary>
		public void Run(params string[] astrArgs)
		{
			Exception oFailure = null;
			System.IO.StringWriter oOutput = new System.IO.StringWriter();
			System.IO.TextWriter oConsole = Console.Out;
			Console.SetOut(oOutput);
			Thread oThread = new Thread(() =>
			{
				int nStep = 0;
				DateTime dtmGiveUp = DateTime.Now.AddMinutes(1);
				Control oInvoker = new Control();
				oInvoker.CreateControl();
				using (System.Windows.Forms.Timer oTimer = new System.Windows.Forms.Timer { Interval = 50 })
				using (new System.Threading.Timer(o => AnswerMessageBoxes(), null, 100, 100))
				{
					oTimer.Tick += (s, e) =>
					{
						if (oFailure == null && DateTime.Now > dtmGiveUp)
						{
							oFailure = new TimeoutException("Step " + nStep + " did not get ready; open: " + string.Join(", ", Application.OpenForms.Cast<Form>().Where(f => f.Visible).Select(f => f.GetType().Name)));
						}
						if (oFailure != null)
						{
							foreach (Form oForm in Application.OpenForms.Cast<Form>().Reverse().ToList())
							{
								oForm.Close();
							}
							return;
						}
						if (nStep < m_oSteps.Count && m_oSteps[nStep].Key())
						{
							Action oAction = m_oSteps[nStep++].Value;
							oInvoker.BeginInvoke(new Action(() =>
							{
								try
								{
									oAction();
								}
								catch (Exception oException)
								{
									oFailure = oException;
								}
							}));
						}
					};
					oTimer.Start();
					try
					{
						if (AppDomain.CurrentDomain.IsDefaultAppDomain())
						{
							typeof(ReportViewerMain).GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { astrArgs });
						}
						else
						{
							// The program as the entry assembly of its domain, as its process has it (the logon checks its module).
							AppDomain.CurrentDomain.ExecuteAssembly(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReportViewer.exe"), astrArgs);
						}
					}
					catch (TargetInvocationException oException)
					{
						oFailure = oException.InnerException;
					}
				}
				if (oFailure == null && nStep < m_oSteps.Count)
				{
					oFailure = new InvalidOperationException("The program ended before step " + nStep + "; messages: " + string.Join(" | ", Messages));
				}
			});
			oThread.SetApartmentState(ApartmentState.STA);
			oThread.Start();
			if (!oThread.Join(TimeSpan.FromMinutes(2)))
			{
				oThread.Abort();
				oFailure = new TimeoutException("The program did not end; messages: " + string.Join(" | ", Messages.Select(m => m.Substring(0, Math.Min(60, m.Length)))) + "; open: " + string.Join(", ", Application.OpenForms.Cast<Form>().Select(f => f.GetType().Name + (f.Visible ? "+" : ""))));
			}
			Console.SetOut(oConsole);
			Output = oOutput.ToString();
			if (oFailure != null)
			{
				System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(oFailure).Throw();
			}
		}

		/// <summary>
		/// Answers the message boxes shown (from a timer thread, through the box's own thread, which
		/// still runs a box's loop after the program's Application.Exit).
		/// </summary>
		private void AnswerMessageBoxes()
		{
			Form[] afrm;
			try
			{
				afrm = Application.OpenForms.Cast<Form>().ToArray();
			}
			catch (InvalidOperationException)
			{
				return;
			}
			foreach (Form oBox in afrm.Where(f => f.GetType().Name == "MessageBoxForm" && f.IsHandleCreated))
			{
				oBox.BeginInvoke(new Action(() =>
				{
					lock (Messages)
					{
						if (oBox.IsDisposed || oBox.Tag != null)
						{
							return;
						}
						oBox.Tag = "answered";
						Messages.Add((string)oBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oBox));
						MessageBoxButtons eButtons = (MessageBoxButtons)oBox.GetType().GetField("msgbox_buttons", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oBox);
						oBox.DialogResult = Answers.Count > 0 ? Answers.Dequeue() : eButtons == MessageBoxButtons.YesNo ? DialogResult.Yes : DialogResult.OK;
					}
				}));
			}
		}

		public static T Field<T>(object oObject, string strName)
		{
			return (T)oObject.GetType().GetField(strName, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(oObject);
		}

		public static void Click(Form frmForm, string strMenuItem)
		{
			Field<MenuItem>(frmForm, strMenuItem).PerformClick();
		}

		public static T Find<T>(Control oParent, string strName) where T : Control
		{
			return (T)oParent.Controls.Find(strName, true)[0];
		}

		public static CrystalReportViewer ReportView(ReportViewerForm frmMain)
		{
			return Field<CrystalReportViewer>(frmMain, "m_oViewer");
		}

		public static ACReport Report(ReportViewerForm frmMain)
		{
			return Field<ACReport>(frmMain, "m_oACReport");
		}

		/// <summary>Picks the report by its title in the Select Report dialog and OKs it.</summary>
		public static void Select(Form frmSelect, string strTitle)
		{
			ListBox lstReports = Find<ListBox>(frmSelect, "lstReports");
			lstReports.SelectedIndex = lstReports.Items.Cast<object>().Select(o => o.ToString()).ToList().IndexOf(strTitle);
			Find<Button>(frmSelect, "cmdOK").PerformClick();
		}

		/// <summary>Sets custom dates in the report parameters dialog and OKs it.</summary>
		public static void Range(Form frmParameters, DateTime dtmStart, DateTime dtmEnd)
		{
			Find<DateTimePicker>(frmParameters, "ctlStartDate").Value = dtmStart.Date;
			Find<DateTimePicker>(frmParameters, "ctlStartTime").Value = DateRangeItem.MinDate.Date + dtmStart.TimeOfDay;
			Find<DateTimePicker>(frmParameters, "ctlEndDate").Value = dtmEnd.Date;
			Find<DateTimePicker>(frmParameters, "ctlEndTime").Value = DateRangeItem.MinDate.Date + dtmEnd.TimeOfDay;
			Find<Button>(frmParameters, "cmdOK").PerformClick();
		}
	}
}
