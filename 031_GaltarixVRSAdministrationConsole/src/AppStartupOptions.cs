/*
 * Turns either a command-line argument array or settings objects from calling code into one bundle
 * of startup flags, a StartupSource value and context objects. The array constructor matches its
 * second entry against the keyword constants in AdminConsoleUtils and sets one flag plus the
 * source. The other three constructors set the source to Internal or ConsolidatedSettings, and set
 * the ProfileManager and VRSExceptions flags from which settings objects are non-null. Only Source
 * and ParentWindow can change after construction; every other property returns what the
 * constructor that ran stored.
 */
using System;
using System.Windows.Forms;
using Galtarix.CondorCentral;
using Galtarix.TrapSettings;
using Galtarix.VRS.Administration.Console.Tools;
using static Galtarix.VRS.Administration.Console.Tools.Utilities;

namespace Galtarix.VRS.Administration.Console
{
   /// <summary>
   /// This class encapsulates the startup command line parameters.
   /// </summary>
   public class AppStartupOptions
   {
      // Member Variables
      private StartupSource m_StartupSource = StartupSource.DesktopIcon;
      /// <summary>
      /// Each flag starts false and each string empty, so an argument that matches no keyword
      /// leaves them all that way.
      /// </summary>
      private bool m_Activate = false;
      private bool m_Deactivate = false;
      private bool m_Scanner = false;
      private string m_DefaultScanner = string.Empty;
      private bool m_ProfileManager = false;
      private bool m_VRSExceptions = false;
      private bool m_VRSAdminUtility = false;
      private bool m_ToggleDemoMode = false;
      private bool m_Register = false;
      private ICondorAll m_CondorSettings = null;
      private TrapSet m_TrapSettings = null;
      private IWin32Window m_ParentWindow = null;
      private string m_CurrentTheme = string.Empty;
      private SettingsUpdateDelegate m_SettingsUpdateMethod = null;
      private string m_RegName = string.Empty;
      private string m_RegCode = string.Empty;

      /// <summary>
      /// Constructor.
      /// </summary>
      /// <param name="parameters">Arguments collection.</param>
      public AppStartupOptions(
         string[] parameters)
      {
         // DesktopIcon is the fallback; a recognised keyword overwrites it, while an unmatched
         // word or toggledemomode keeps it.
         m_StartupSource = StartupSource.DesktopIcon;

         // Entry 0 is never examined, and with zero or one entries every default stands; the array
         // itself must not be null, because Length is read without a check.
         if (parameters.Length > 1)
         {
            // Splitting on '/' and '-' strips a leading switch character: "/Scanner" gives ["",
            // "Scanner"] and parts[1] is used, while a bare "scanner" gives one part. A word with
            // one of these characters inside, such as "add-scanner", gives ["add", "scanner"], so
            // the text after it is matched.
            string[] parts = (parameters[1]).Split(new char[] { '/', '-' });
            string commandLineParam = parts.Length == 1 ? parts[0] : parts[1];

            // Keywords are compared case-insensitively against the AdminConsoleUtils constants,
            // and the first branch that matches wins.
            if (commandLineParam.Equals(AdminConsoleUtils.c_clpActivate, StringComparison.InvariantCultureIgnoreCase))
            {
               m_Activate = true;
               m_StartupSource = StartupSource.CommandLine;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpDeactivate, StringComparison.InvariantCultureIgnoreCase))
            {
               m_Deactivate = true;
               m_StartupSource = StartupSource.CommandLine;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpScanner, StringComparison.InvariantCultureIgnoreCase))
            {
               m_Scanner = true;
               m_StartupSource = StartupSource.CommandLine;
               // An optional third entry names the scanner; without it DefaultScanner stays empty.
               m_DefaultScanner = parameters.Length > 2 ? parameters[2] : string.Empty;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpCapture10, StringComparison.InvariantCultureIgnoreCase))
            {
               m_Scanner = true;
               // Same scanner flag and optional scanner name as the scanner keyword, but with the
               // KC10 source value.
               m_StartupSource = StartupSource.KC10;
               m_DefaultScanner = parameters.Length > 2 ? parameters[2] : string.Empty;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpAddScanner, StringComparison.InvariantCultureIgnoreCase))
            {
               // Sets the scanner flag without reading a scanner name, so DefaultScanner stays
               // empty.
               m_Scanner = true;
               m_StartupSource = StartupSource.KC10FromAnnotationManager;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpAdmin, StringComparison.InvariantCultureIgnoreCase))
            {
               m_VRSAdminUtility = true;
               m_StartupSource = StartupSource.VRSAdminUtility;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpToggleDemo, StringComparison.InvariantCultureIgnoreCase))
            {
               // Only this flag changes; Source stays DesktopIcon.
               m_ToggleDemoMode = true;
            }
            else if (commandLineParam.Equals(AdminConsoleUtils.c_clpRegister, StringComparison.InvariantCultureIgnoreCase))
            {
               m_Register = true;
               // With just the keyword present, the source becomes RegisterFromCommandLine and
               // RegName and RegCode stay empty. With more entries, e.g. {"x", "/register",
               // "Name", "Code"}, the source is CommandLine, RegName is "Name" and RegCode is
               // "Code"; a missing fourth entry leaves RegCode empty.
               if (parameters.Length == 2)
               {
                  m_StartupSource = StartupSource.RegisterFromCommandLine;
               }
               else
               {
                  m_StartupSource = StartupSource.CommandLine;
                  m_RegName = parameters.Length > 2 ? parameters[2] : string.Empty;
                  m_RegCode = parameters.Length > 3 ? parameters[3] : string.Empty;
               }
            }
         }
      }

      /// <summary>
      /// Constructor.
      /// </summary>
      /// <param name="condorSettings">ICondorAll object settings.</param>
      /// <param name="parentWindow">Associated parent window.</param>
      /// <param name="currentTheme">Current theme value.</param>
      /// <param name="settingsUpdateMethod">Settings update method.</param>
      public AppStartupOptions(
         ICondorAll condorSettings,
         IWin32Window parentWindow,
         string currentTheme,
         SettingsUpdateDelegate settingsUpdateMethod)
      {
         // ProfileManager is true only when condorSettings is non-null; every command-line flag
         // stays false on this path.
         m_StartupSource = StartupSource.Internal;
         m_ProfileManager = condorSettings != null;
         m_CondorSettings = condorSettings;
         m_ParentWindow = parentWindow;
         m_CurrentTheme = currentTheme;
         m_SettingsUpdateMethod = settingsUpdateMethod;
      }

      /// <summary>
      /// Constructor.
      /// </summary>
      /// <param name="trapSettings">VRS exceptions object settings.</param>
      /// <param name="parentWindow">Associated parent window.</param>
      /// <param name="currentTheme">Current theme value.</param>
      public AppStartupOptions(
         TrapSet trapSettings,
         IWin32Window parentWindow,
         string currentTheme)
      {
         m_StartupSource = StartupSource.Internal;
         // VRSExceptions reflects whether trap settings were supplied; no delegate is taken here,
         // so SettingsUpdateMethod stays null.
         m_VRSExceptions = trapSettings != null;
         m_TrapSettings = trapSettings;
         m_ParentWindow = parentWindow;
         m_CurrentTheme = currentTheme;
      }

      /// <summary>
      /// Constructor.
      /// </summary>
      /// <param name="condorSettings">ICondorAll object settings.</param>
      /// <param name="trapSettings">VRS exceptions object settings.</param>
      /// <param name="parentWindow">Associated parent window.</param>
      /// <param name="currentTheme">Current theme value.</param>
      public AppStartupOptions(
         ICondorAll condorSettings,
         TrapSet trapSettings,
         IWin32Window parentWindow,
         string currentTheme)
      {
         // Either settings object may be null; each flag follows its own object, so both, one or
         // neither can be true while the source is still ConsolidatedSettings.
         m_StartupSource = StartupSource.ConsolidatedSettings;
         m_CondorSettings = condorSettings;
         m_TrapSettings = trapSettings;
         m_ParentWindow = parentWindow;
         m_CurrentTheme = currentTheme;
         m_ProfileManager = condorSettings != null;
         m_VRSExceptions = trapSettings != null;
      }

      #region Properties

      /// <summary>
      /// Gets or sets the startup source.
      /// </summary>
      public StartupSource Source
      {
         // Unlike the flags, Source can be reassigned after construction.
         get { return m_StartupSource; }
         set { m_StartupSource = value; }
      }

      /// <summary>
      /// Gets the Activate flag.
      /// </summary>
      public bool Activate
      {
         get { return m_Activate; }
      }

      /// <summary>
      /// Gets the Deactivate flag.
      /// </summary>
      public bool Deactivate
      {
         get { return m_Deactivate; }
      }

      /// <summary>
      /// Gets the Scanner flag.
      /// </summary>
      public bool Scanner
      {
         get { return m_Scanner; }
      }

      /// <summary>
      /// Gets the DefaultScanner.
      /// </summary>
      public string DefaultScanner
      {
         get { return m_DefaultScanner; }
      }

      /// <summary>
      /// Gets the ProfileManager.
      /// </summary>
      public bool ProfileManager
      {
         get { return m_ProfileManager; }
      }

      /// <summary>
      /// Gets the VRSExceptions.
      /// </summary>
      public bool VRSExceptions
      {
         get { return m_VRSExceptions; }
      }

      /// <summary>
      /// Gets the CondorSettings.
      /// </summary>
      public ICondorAll CondorSettings
      {
         // Null unless a constructor taking condorSettings received one; the argument-array
         // constructor never sets it.
         get { return m_CondorSettings; }
      }

      /// <summary>
      /// Gets the TrapSettings.
      /// </summary>
      public TrapSet TrapSettings
      {
         // Null unless a constructor taking trapSettings received one.
         get { return m_TrapSettings; }
      }

      /// <summary>
      /// Gets or sets the ParentWindow.
      /// </summary>
      public IWin32Window ParentWindow
      {
         get { return m_ParentWindow; }
         // Settable, so a parent window can be supplied after an argument-array start, which never
         // sets one.
         set { m_ParentWindow = value; }
      }

      /// <summary>
      /// Gets the current theme.
      /// </summary>
      public string CurrentTheme
      {
         get { return m_CurrentTheme; }
      }

      /// <summary>
      /// Gets the SettingsUpdateMethod.
      /// </summary>
      public SettingsUpdateDelegate SettingsUpdateMethod
      {
         // Only the constructor with a settingsUpdateMethod parameter sets this; every other path
         // returns null.
         get { return m_SettingsUpdateMethod; }
      }

      /// <summary>
      /// Gets the VRSAdminUtility.
      /// </summary>
      public bool VRSAdminUtility
      {
         get { return m_VRSAdminUtility; }
      }

      /// <summary>
      /// Gets ToggleDemoMode.
      /// </summary>
      public bool ToggleDemoMode
      {
         get { return m_ToggleDemoMode; }
      }

      /// <summary>
      /// Gets Register.
      /// </summary>
      public bool Register
      {
         get { return m_Register; }
      }

      /// <summary>
      /// Gets RegName.
      /// </summary>
      public string RegName
      {
         // Empty unless register came with at least one extra argument.
         get { return m_RegName; }
      }

      /// <summary>
      /// Gets RegCode.
      /// </summary>
      public string RegCode
      {
         // Empty unless register came with a fourth argument entry.
         get { return m_RegCode; }
      }

      #endregion Properties
   }
}
