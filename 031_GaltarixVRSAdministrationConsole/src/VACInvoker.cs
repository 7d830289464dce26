namespace Galtarix.VRS.Administration.Console
{
	using System;
	using System.Diagnostics;
	using System.Drawing;
	using System.Runtime.InteropServices;   // util
	using System.Threading;
	using System.Windows.Forms;
	using Galtarix.GaltarixLicensing.KLC;
	using Galtarix.VRS.Administration.Console.Properties;
	using Galtarix.VRS.Administration.Console.Tools;

	/// <summary>
	/// The class invokes the VAC and performs the initializations.
	/// </summary>
	public class VACInvoker
	{
		/// <summary>
		/// handle to admin console instance checker mutex
		/// </summary>
		private static Mutex _singleAdminConsoleInstanceMutex = new Mutex(false, "GaltarixVRSAdministrationConsole");

		/// <summary>
		/// status code of application run
		/// </summary>
		public static readonly int SUCCESS = 0;

		/// <summary>
		/// status code for duplicate startup
		/// </summary>
		public static readonly int ERROR_ALREADYRUNNING = 99;

		/// <summary>
		/// status code of unexpected exits
		/// </summary>
		public static readonly int ERROR_UNKNOWN = 2;  // error codes are expected to be nonzero

		private static bool m_DevXInitialized = false;

		private AppStartupOptions _appStartupOptions;
		private static VACInvoker _instance;
		/// <summary>
		/// The <see cref="OEMResources"/> object for use by assemblies in the VAC application to acquire OEM-specific resources.
		/// </summary>
		private OEMResources _oemResources;

		#region Static Methods
		/// <summary>
		/// Returns the instance of VAC
		/// </summary>
		/// <returns></returns>
		public static VACInvoker GetInstance()
		{
			// The instance is created on first request and reused for every later call.
			if (_instance == null)
			{
				_instance = new VACInvoker();
			}

			return _instance;
		}
		#endregion

		#region Construction
		/// <summary>
		/// Defined as protected to ensure that no one can instantiate this class
		/// </summary>
		protected VACInvoker()
		{
		}
		#endregion

		#region Properties
		public AppStartupOptions AppStartupOptions
		{
			get
			{
				return _appStartupOptions;
			}
			internal set
			{
				this._appStartupOptions = value;
			}
		}

		public OEMResources OEMResources
		{
			get
			{
				return _oemResources;
			}
			internal set
			{
				this._oemResources = value;
			}
		}
		#endregion

		#region DevX Tools
		public static void InitDevX(string currentTheme)
		{
			// Only the first call applies a theme. Later calls return at once and ignore their
			// argument, even if it differs.
			if (m_DevXInitialized)
			{
				return;
			}

			m_DevXInitialized = true;
			DevExpress.Skins.SkinManager.EnableFormSkins();
			string strLastUsedThemeName;
			// A null or empty theme falls back to the last theme the skin helper recorded.
			if (string.IsNullOrEmpty(currentTheme))
			{
				strLastUsedThemeName = SkinHelper.GetInstance().GetLastUsedThemeName();
			}
			else
			{
				strLastUsedThemeName = currentTheme;
			}
			// The theme is loaded into the theme manager before the DevExpress skin is switched to
			// the same name.
			Tools.ThemesManager.GetInstance().LoadTheme(strLastUsedThemeName);
			DevExpress.LookAndFeel.UserLookAndFeel.Default.SetSkinStyle(strLastUsedThemeName);
		}
		#endregion

		#region Methods

		/// <summary>
		/// Checks for a valid license.
		/// </summary>
		private void CheckLicense()
		{
		}

		/// <summary>
		/// Initializes this class.
		/// </summary>
		/// <returns><c>true</c> if the init was successful, <c>false</c> otherwise.</returns>
		private bool Init()
		{
			LogManager.GetInstance().Log(this, "Init()");

			return true;
		}

		/// <summary>
		/// Galtarix.VRS.Administration.Console application execution.
		/// </summary>
		/// <param name="ParentWindow"></param>
		/// <param name="CallerParam"></param>
		/// <returns></returns>
		public int Run(IWin32Window ParentWindow, string CallerParam)
		{
			// Index 1 carries the action for AppStartupOptions and stays empty unless the caller
			// is "kc10". CallerParam must not be null, or Equals throws NullReferenceException.
			string[] args = new string[2] { "", "" };
			if (CallerParam.Equals("kc10", StringComparison.InvariantCultureIgnoreCase))
			{
				args[1] = "addscanner";
			}

			AppStartupOptions aso = new AppStartupOptions(args);
			aso.ParentWindow = ParentWindow;
			return this.Run(aso);
		}

		/// <summary>
		/// Galtarix.VRS.Administration.Console application execution.
		/// </summary>
		/// <returns></returns>
		public int Run(AppStartupOptions aso)
		{
			this._appStartupOptions = aso;

			InitDevX(aso.CurrentTheme);

			bool exclusive = false;
			try
			{
				// Waits up to four seconds for another console to release the named mutex. An
				// abandoned mutex passes ownership to this thread, so the run continues as the
				// single instance.
				exclusive = _singleAdminConsoleInstanceMutex.WaitOne(TimeSpan.FromSeconds(4), false);
			}
			catch (AbandonedMutexException)
			{
				exclusive = true;
			}
			if (exclusive)
			{
				// The resources are created only after the mutex is held, so a second instance
				// does not replace the shared manager.
				_oemResources = new OEMResources();
				// The profile manager and exceptions views skip the app state handling and the
				// silent operations. They return through Exit(null) even when the dialog threw, so
				// the caller sees SUCCESS.
				if (aso.ProfileManager || aso.VRSExceptions)
				{
					try
					{
						if (this.Init())
						{
							Utilities.SetAppTheme(aso.CurrentTheme);
							AdminDialog dialog = new AdminDialog();
							dialog.StartupOptions = aso;
							dialog.ShowDialog(aso.ParentWindow);
						}
					}
					catch (Exception ex)
					{
						LogManager.GetInstance().Log(this, ex);
					}

					return this.Exit(null);
				}

				Utilities.GetAppState();
				// App state 1 marks the console as running. Exit later sets 0 for a normal end or
				// 2 after an exception.
				Utilities.SetAppState(1);
				try
				{
					if (this.Init())
					{
						if (aso.Activate)
						{
							// Activation first calls the native restore routine, before the dialog
							// is created.
							KAdminServics_RestoreFromUpgrade();
						}

						AdminDialog dialog = new AdminDialog();
						dialog.StartupOptions = aso;
						// The ladder picks at most one silent operation, in this precedence:
						// Deactivate, Scanner, ToggleDemoMode, Register. Scanner needs a non-empty
						// DefaultScanner, and Register needs a name or a code. Otherwise the flag
						// falls through to the interactive dialog.
						bool silentOp = false;
						if (aso.Deactivate)
						{
							silentOp = true;
						}
						else if (aso.Scanner && !string.IsNullOrEmpty(aso.DefaultScanner))
						{
							silentOp = true;
						}
						else if (aso.ToggleDemoMode)
						{
							silentOp = true;
						}
						else if (aso.Register && (!string.IsNullOrEmpty(aso.RegCode) || !string.IsNullOrEmpty(aso.RegName)))
						{
							silentOp = true;
						}

						if (silentOp)
						{
							int result = SUCCESS;
							string errorString = string.Empty;
							// This dispatch tests the same flags in the same order as the ladder
							// above. Keep both orders in step when adding or reordering an
							// operation.
							if (dialog.StartupOptions.Deactivate)
							{
								result = dialog.SilentDeactivate();
								if (result != SUCCESS)
								{
									errorString = string.Format(Resources.Error_InstallerCallDeactivate, result);
								}
							}
							else if (dialog.StartupOptions.Scanner)
							{
								result = dialog.SilentScannerConfigure(aso.DefaultScanner);
								if (result != SUCCESS)
								{
									errorString = string.Format(Resources.Error_InstallerCallScannerConfig, aso.DefaultScanner, result);
								}
							}
							else if (dialog.StartupOptions.ToggleDemoMode)
							{
								result = dialog.SilentToggleDemoMode();
								if (result != SUCCESS)
								{
									errorString = string.Format(Resources.Error_StartMenuCallToggle, result);
								}
							}
							else if (dialog.StartupOptions.Register)
							{
								result = dialog.SilentRegisterOEM(dialog.StartupOptions.RegName, dialog.StartupOptions.RegCode);
								if (result != SUCCESS)
								{
									errorString = string.Format(Resources.Error_InstallerCallCorporateRegister, result, dialog.StartupOptions.RegName, dialog.StartupOptions.RegCode);
								}
							}

							if (result != SUCCESS)
							{
								// The failure text goes to the application log and also to the
								// event log under the licensing source.
								LogManager.GetInstance().Log(this, new ApplicationException(errorString));
								Utilities.WriteToEventLog("Galtarix VRS Licensing", errorString, EventLogEntryType.Error);
							}

							// The silent operation's own status code is returned as the process
							// result. It is not mapped through Exit.
							this.Exit(null);
							return result;
						}
						else
						{
							Application.Run(dialog);
							// After an interactive registration, the caller gets the OEM state as
							// an integer rather than SUCCESS.
							if (aso.Register)
							{
								int oemState = (int)KAdminServices.GetOEMState();
								this.Exit(null);
								return oemState;
							}
						}
					}
					else
					{
						return this.Exit(null);
					}
				}
				catch (Exception ex)
				{
					LogManager.GetInstance().Log(this, ex);
					// An exception here sets app state 2 and returns ERROR_UNKNOWN instead of
					// propagating.
					return this.Exit(ex);
				}

				return this.Exit(null);
			}
			else
			{
				Utilities.ShowError(Resources.Startup_AnotherInstanceRunning, Resources.ApplicationName);
				Utilities.WriteToEventLog(
					"Galtarix VRS Administration Console",
					Resources.Startup_AnotherInstanceRunning,
					EventLogEntryType.Error);
				return ERROR_ALREADYRUNNING;
			}
		}

		/// <summary>
		/// Releases the instance mutex and resets the app state. Called when Galtarix.VRS.Administration.Console exits.
		/// </summary>
		private int Exit(Exception ex)
		{
			// ReleaseMutex throws if the calling thread does not own the mutex. Exit must
			// therefore be reached only on the path where WaitOne returned true.
			_singleAdminConsoleInstanceMutex.ReleaseMutex();
			if (ex != null)
			{
				Utilities.SetAppState(2);
				return ERROR_UNKNOWN;
			}
			else
			{
				Utilities.SetAppState(0);
				return SUCCESS;
			}
		}

		#endregion
		#region interop
		[DllImport("KAdminServices.dll")]
		private static extern void KAdminServics_RestoreFromUpgrade();
		#endregion
	}

	/// <summary>
	/// Provides OEM-specific resource access to classes within the application.
	/// </summary>
	public class OEMResources : OEMResourceManager
	{
		#region assembly info accessors
		/// <summary>
		/// Gets the AssemblyTitle for this assembly.
		/// </summary>
		/// <returns>The AssemblyTitle for this assembly.</returns>
		private string GetAssemblyTitle()
		{
			var assemblyTitleAttributes = System.Reflection.Assembly.GetAssembly(this.GetType()).GetCustomAttributes(typeof(System.Reflection.AssemblyTitleAttribute), false);
			// The assembly must carry an AssemblyTitle attribute, otherwise indexing the empty
			// array throws IndexOutOfRangeException.
			return ((System.Reflection.AssemblyTitleAttribute)(assemblyTitleAttributes[0])).Title;
		}

		/// <summary>
		/// Gets the assembly version in a more readable (specified) format.
		/// </summary>
		/// <returns>The Assembly version.</returns>
		private string GetAssemblyVersion()
		{
			var ver = System.Reflection.Assembly.GetAssembly(this.GetType()).GetName().Version;
			return string.Format("{0}.{1:00}.{2:000}.{3}", ver.Major, ver.Minor, ver.Build, ver.Revision);
		}
		#endregion

		#region OEMResourceManager members

		/// <summary>
		/// Gets the name of the application.
		/// </summary>
		/// <returns>The name of the application.</returns>
		public override string ApplicationName
		{
			get
			{
				return GetAssemblyTitle();
			}
		}

		/// <summary>
		/// Gets the product version of the application.
		/// </summary>
		/// <returns>The product version of the application.</returns>
		public override string ProductVersion
		{
			get
			{
				return GetAssemblyVersion();
			}
		}

		/// <summary>
		/// Gets the copyright message for the application.
		/// </summary>
		/// <returns>The copyright message of the application.</returns>
		public override string Copyright
		{
			get
			{
				return Resources.Copyright;
			}
		}

		/// <summary>
		/// Gets the full copyright message for the application.
		/// </summary>
		/// <returns>The full copyright message of the application.</returns>
		public override string FullCopyright
		{
			get
			{
				return Resources.FullCopyright;
			}
		}

		/// <summary>
		/// Gets the site where Tech support can be found.
		/// </summary>
		/// <returns>The Url for Galtarix support.</returns>
		public override string TechSupportSite
		{
			get
			{
				return Resources.TechSupportWebSite;
			}
		}

		/// <summary>
		/// Returns the application icon
		/// </summary>
		/// <returns></returns>
		public override Icon ApplicationIcon
		{
			get
			{
				return Resources.VRSAdministrationConsole;
			}
		}

		/// <summary>
		/// The default product image that should be displayed within the About dialog.
		/// </summary>
		/// <returns>An Image object for display within the main application.</returns>
		public override Image AboutImage
		{
			get
			{
				return ResourcesExt.IMG_About;
			}
		}

		/// <summary>
		/// Gets the Elite product image that should be displayed within the About dialog.
		/// </summary>
		/// <returns>An Image object for display within the Elite product version.</returns>
		public override Image AboutEliteImage
		{
			get
			{
				return ResourcesExt.IMG_AboutElite;
			}
		}

		/// <summary>
		/// Gets the basic product image that should be displayed within the About dialog.
		/// </summary>
		/// <returns>An Image object for display within the Basic product version.</returns>
		public override Image AboutBasicImage
		{
			get
			{
				return ResourcesExt.IMG_AboutVRS;
			}
		}

		/// <summary>
		/// Gets the Standard product image that should be displayed within the About dialog.
		/// </summary>
		/// <returns>An Image object for display within the Standard product version.</returns>
		public override Image AboutProfessionalImage
		{
			get
			{
				return ResourcesExt.IMG_AboutVRS;
			}
		}

		/// <summary>
		/// Gets the Galtarix VRS product default product image.
		/// </summary>
		/// <returns>An Image object for display within the Galtarix VRS product version.</returns>
		public override Image AboutVrsImage
		{
			get
			{
				return ResourcesExt.IMG_AboutVRS;
			}
		}

		/// <summary>
		/// Gets the about form foreground color.
		/// </summary>
		public override Color AboutForeColor
		{
			get
			{
				// An alpha of 0 makes this color fully transparent, so only its RGB part is
				// meaningful to consumers.
				return Color.FromArgb(0, 255, 255, 255);
			}
		}

		/// <summary>
		/// Gets the about form background color.
		/// </summary>
		public override Color AboutBackColor
		{
			get
			{
				// Same as the foreground color: alpha 0, RGB 45, 104, 178.
				return Color.FromArgb(0, 45, 104, 178);
			}
		}

		public override string DefaultThemeName
		{
			get
			{
				// Name of the theme used when no other theme is chosen.
				return "Blue";
			}
		}

		#endregion

		/// <summary>
		/// Constructor
		/// </summary>
		public OEMResources()
			: base()
		{
			// Each construction replaces the shared resource manager, so the most recently created
			// OEMResources is the one other assemblies see.
			OEMResourceManager.m_OEMResourceManager = this;
		}
	}
}
