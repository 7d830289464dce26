/*
 * Loads a named look-and-feel theme from a folder beside the executable and exposes its resolved
 * colors and fonts through CurrentTheme. LoadTheme replaces CurrentTheme with a fresh
 * ThemeSettings and registers the theme's DevExpress skin assembly if one is present. It then
 * reads the theme's look-and-feel property file and copies it into CurrentTheme via
 * UpdateCurrentTheme. A shared instance is kept in a static field, reached through GetInstance or
 * replaced through CreateInstance. LoadTheme does not raise ThemeChanged; notifying subscribers
 * takes a separate RaiseThemeChanged call.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using DevExpress.Skins;
using System.Drawing;
using System.Runtime.Serialization;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public class ThemesManager
    {
        /// <summary>
        /// Name of the subfolder under the executable's directory that holds one folder per theme.
        /// </summary>
        private const string cstr_ThemeFileFolder = "Themes";
        /// <summary>
        /// Extensions of the two files a theme folder may contain, each named after the theme: a
        /// DevExpress skin assembly and a look-and-feel properties file.
        /// </summary>
        private const string cstr_DevExThemeFileExt = "dll";
        private const string cstr_EclipseThemeFileExt = "ESkin";

        /// <summary>
        /// Every LoadTheme call replaces this with a new object, so code holding the previous
        /// reference keeps the old settings; read it through this field after a load.
        /// </summary>
        public ThemeSettings CurrentTheme;
        public event EventHandler<EventArgs> ThemeChanged;
        /// <summary>
        /// Invokes ThemeChanged with this manager as sender and an empty EventArgs; the null check
        /// avoids an invocation when no handler is attached.
        /// </summary>
        public void RaiseThemeChanged(string strThemeName)
        {
            if (ThemeChanged != null)
                ThemeChanged(this, new EventArgs());
        }

        /// <summary>
        /// Computed once per instance, at construction, from the directory of the running
        /// executable; for an executable in folder X this is X\Themes.
        /// </summary>
        public string ThemesFolder = Path.Combine(Path.GetDirectoryName(Application.ExecutablePath), cstr_ThemeFileFolder);

        /// <summary>
        /// Shared instance. CreateInstance always overwrites it with a new manager, dropping the
        /// previous one along with its CurrentTheme and ThemeChanged subscribers. GetInstance
        /// creates one only when none exists yet.
        /// </summary>
        private static ThemesManager m_ThemesManager;
        public static ThemesManager CreateInstance()
        {
            m_ThemesManager = new ThemesManager();
            return m_ThemesManager;
        }

        public static ThemesManager GetInstance()
        {
            // Lazy creation on first request; after that the same instance is returned until
            // CreateInstance replaces it.
            if (m_ThemesManager == null)
            {
                m_ThemesManager = new ThemesManager();
            }
            return m_ThemesManager;
        }

        public void LoadTheme(string strThemeName)
        {
            // Starting from a new ThemeSettings means properties the theme files do not supply
            // keep the defaults of a new ThemeSettings, not the previous theme's values.
            CurrentTheme = new ThemeSettings();

            // Assign name
            if (!String.IsNullOrEmpty(strThemeName))
                CurrentTheme.Name = strThemeName;

            // Both theme files are looked up inside a folder named after the theme: for theme Blue
            // the paths are ThemesFolder\Blue\Blue.dll and ThemesFolder\Blue\Blue.ESkin.
            string strThemeFolder = Path.Combine(ThemesFolder, strThemeName);

            // Load DevExpress Theme DLL
            string strThemePath = Path.Combine(strThemeFolder, strThemeName + "." + cstr_DevExThemeFileExt);
            // A missing skin assembly is silently skipped. A load or registration failure is only
            // logged as a warning, and loading continues with the properties file.
            if (!String.IsNullOrEmpty(strThemePath) && File.Exists(strThemePath))
            {
                try
                {
                    // The loaded assembly's skins are then made available through the DevExpress
                    // default SkinManager.
                    Assembly assembly = Assembly.LoadFrom(strThemePath);
                    SkinManager.Default.RegisterAssembly(assembly);
                }
                catch (Exception ex)
                {
                    LogManager.GetInstance().Log(this, ex.Message, LogLevel.Warning);
                }
            }

            // Load Look and Feel Properties
            string strLF_Props = Path.Combine(strThemeFolder, strThemeName + "." + cstr_EclipseThemeFileExt);
            // Without this file UpdateCurrentTheme is not called, and CurrentTheme keeps only its
            // Name, if one was given, plus the defaults of a new ThemeSettings.
            if (!String.IsNullOrEmpty(strLF_Props) && File.Exists(strLF_Props))
            {
                try
                {
                    // Only a SerializationException is caught and logged here. Any other exception
                    // from reading the file or from UpdateCurrentTheme propagates to the LoadTheme
                    // caller.
                    LookAndFeelProperties lf_props = LookAndFeelProperties.Load(strLF_Props);
                    UpdateCurrentTheme(lf_props);
                }
                catch (SerializationException ex)
                {
                    LogManager.GetInstance().Log(this, ex.Message, LogLevel.Warning);
                }
            }
        }

        /// <summary>
        /// Copies each font and the gradient mode as stored, and resolves every color entry by one
        /// rule. When the entry's DevExColors is 0, the literal Color from the file is used;
        /// otherwise DevExColors is passed to CurrentTheme.GetColor. So an entry with DevExColors 0
        /// keeps its literal color, while any non-zero DevExColors ignores the literal one.
        /// </summary>
        private void UpdateCurrentTheme(LookAndFeelProperties lookAndFeelProperties)
        {
            // Relies on LoadTheme having just assigned CurrentTheme; every color line below
            // repeats the same 0-or-GetColor choice.
            CurrentTheme.ActiveDocumentBackColor = lookAndFeelProperties.ActiveDocumentBackColor.DevExColors == 0 ? lookAndFeelProperties.ActiveDocumentBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.ActiveDocumentBackColor.DevExColors);
            // Fonts have no DevExColors alternative and are assigned straight from the loaded
            // properties.
            CurrentTheme.BatchesListCaptionFont = lookAndFeelProperties.BatchesListCaptionFont;
            CurrentTheme.BatchesListCaptionForeColor = lookAndFeelProperties.BatchesListCaptionForeColor.DevExColors == 0 ? lookAndFeelProperties.BatchesListCaptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.BatchesListCaptionForeColor.DevExColors);
            CurrentTheme.BatchesListItems = lookAndFeelProperties.BatchesListItems.DevExColors == 0 ? lookAndFeelProperties.BatchesListItems.Color : CurrentTheme.GetColor(lookAndFeelProperties.BatchesListItems.DevExColors);
            CurrentTheme.BatchesListItemsFont = lookAndFeelProperties.BatchesListItemsFont;
            CurrentTheme.DocumentBackColor = lookAndFeelProperties.DocumentBackColor.DevExColors == 0 ? lookAndFeelProperties.DocumentBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.DocumentBackColor.DevExColors);
            CurrentTheme.DocumentCaptionFont = lookAndFeelProperties.DocumentCaptionFont;
            CurrentTheme.DocumentCaptionForeColor = lookAndFeelProperties.DocumentCaptionForeColor.DevExColors == 0 ? lookAndFeelProperties.DocumentCaptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.DocumentCaptionForeColor.DevExColors);
            CurrentTheme.DocumentTitleBackColor = lookAndFeelProperties.DocumentTitleBackColor.DevExColors == 0 ? lookAndFeelProperties.DocumentTitleBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.DocumentTitleBackColor.DevExColors);
            CurrentTheme.DocumentTitleBackColorGradient = lookAndFeelProperties.DocumentTitleBackColorGradient.DevExColors == 0 ? lookAndFeelProperties.DocumentTitleBackColorGradient.Color : CurrentTheme.GetColor(lookAndFeelProperties.DocumentTitleBackColorGradient.DevExColors);
            CurrentTheme.LassoColor = lookAndFeelProperties.LassoColor.DevExColors == 0 ? lookAndFeelProperties.LassoColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.LassoColor.DevExColors);
            CurrentTheme.PageNumberCaptionFont = lookAndFeelProperties.PageNumberCaptionFont;
            CurrentTheme.PageBoundaryColor = lookAndFeelProperties.PageBoundaryColor.DevExColors == 0 ? lookAndFeelProperties.PageBoundaryColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PageBoundaryColor.DevExColors);
            CurrentTheme.PageShadowColor = lookAndFeelProperties.PageShadowColor.DevExColors == 0 ? lookAndFeelProperties.PageShadowColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PageShadowColor.DevExColors);
            CurrentTheme.PageNumberCaptionForeColor = lookAndFeelProperties.PageNumberCaptionForeColor.DevExColors == 0 ? lookAndFeelProperties.PageNumberCaptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PageNumberCaptionForeColor.DevExColors);
            // The page number caption has a separate foreground color for the active document.
            CurrentTheme.PageNumberCaptionForeColorInActiveDoc = lookAndFeelProperties.PageNumberCaptionForeColorInActiveDoc.DevExColors == 0 ? lookAndFeelProperties.PageNumberCaptionForeColorInActiveDoc.Color : CurrentTheme.GetColor(lookAndFeelProperties.PageNumberCaptionForeColorInActiveDoc.DevExColors);
            CurrentTheme.PerformanceCaptionFont = lookAndFeelProperties.PerformanceCaptionFont;
            CurrentTheme.PerformanceCaptionForeColor = lookAndFeelProperties.PerformanceCaptionForeColor.DevExColors == 0 ? lookAndFeelProperties.PerformanceCaptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PerformanceCaptionForeColor.DevExColors);
            CurrentTheme.PerformanceText = lookAndFeelProperties.PerformanceText.DevExColors == 0 ? lookAndFeelProperties.PerformanceText.Color : CurrentTheme.GetColor(lookAndFeelProperties.PerformanceText.DevExColors);
            CurrentTheme.PerformanceTextFont = lookAndFeelProperties.PerformanceTextFont;
            CurrentTheme.PreviewDescriptionFont = lookAndFeelProperties.PreviewDescriptionFont;
            CurrentTheme.PreviewPageNumberFont = lookAndFeelProperties.PreviewPageNumberFont;
            CurrentTheme.PreviewTextFont = lookAndFeelProperties.PreviewTextFont;
            CurrentTheme.PreviewDescriptionForeColor = lookAndFeelProperties.PreviewDescriptionForeColor.DevExColors == 0 ? lookAndFeelProperties.PreviewDescriptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PreviewDescriptionForeColor.DevExColors);
            CurrentTheme.PreviewPageNumberForeColor = lookAndFeelProperties.PreviewPageNumberForeColor.DevExColors == 0 ? lookAndFeelProperties.PreviewPageNumberForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PreviewPageNumberForeColor.DevExColors);
            CurrentTheme.PreviewTextForeColor = lookAndFeelProperties.PreviewTextForeColor.DevExColors == 0 ? lookAndFeelProperties.PreviewTextForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PreviewTextForeColor.DevExColors);
            CurrentTheme.PreviewTitleBackColor = lookAndFeelProperties.PreviewTitleBackColor.DevExColors == 0 ? lookAndFeelProperties.PreviewTitleBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.PreviewTitleBackColor.DevExColors);
            CurrentTheme.PreviewTitleBackColorGradient = lookAndFeelProperties.PreviewTitleBackColorGradient.DevExColors == 0 ? lookAndFeelProperties.PreviewTitleBackColorGradient.Color : CurrentTheme.GetColor(lookAndFeelProperties.PreviewTitleBackColorGradient.DevExColors);
            // Active and inactive preview title colors are resolved separately, so a theme can
            // give the active preview title its own background and gradient.
            CurrentTheme.PreviewActiveTitleBackColor = lookAndFeelProperties.PreviewActiveTitleBackColor.DevExColors == 0 ? lookAndFeelProperties.PreviewActiveTitleBackColor.Color: CurrentTheme.GetColor(lookAndFeelProperties.PreviewActiveTitleBackColor.DevExColors);
            CurrentTheme.PreviewActiveTitleBackColorGradient = lookAndFeelProperties.PreviewActiveTitleBackColorGradient.DevExColors == 0 ? lookAndFeelProperties.PreviewActiveTitleBackColorGradient.Color : CurrentTheme.GetColor(lookAndFeelProperties.PreviewActiveTitleBackColorGradient.DevExColors);
            CurrentTheme.SelectedDocumentCaptionForeColor = lookAndFeelProperties.SelectedDocumentCaptionForeColor.DevExColors == 0 ? lookAndFeelProperties.SelectedDocumentCaptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SelectedDocumentCaptionForeColor.DevExColors);
            CurrentTheme.SelectedDocumentTitleBackColor = lookAndFeelProperties.SelectedDocumentTitleBackColor.DevExColors == 0 ? lookAndFeelProperties.SelectedDocumentTitleBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SelectedDocumentTitleBackColor.DevExColors);
            CurrentTheme.SelectedDocumentTitleBackColorGradient = lookAndFeelProperties.SelectedDocumentTitleBackColorGradient.DevExColors == 0 ? lookAndFeelProperties.SelectedDocumentTitleBackColorGradient.Color : CurrentTheme.GetColor(lookAndFeelProperties.SelectedDocumentTitleBackColorGradient.DevExColors);
            CurrentTheme.SelectionColor = lookAndFeelProperties.SelectionColor.DevExColors == 0 ? lookAndFeelProperties.SelectionColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SelectionColor.DevExColors);
            CurrentTheme.SingleViewerBackColor = lookAndFeelProperties.SingleViewerBackColor.DevExColors == 0 ? lookAndFeelProperties.SingleViewerBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SingleViewerBackColor.DevExColors);
            CurrentTheme.SingleViewerCaptionFont = lookAndFeelProperties.SingleViewerCaptionFont;
            CurrentTheme.SingleViewerCaptionForeColor = lookAndFeelProperties.SingleViewerCaptionForeColor.DevExColors == 0 ? lookAndFeelProperties.SingleViewerCaptionForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SingleViewerCaptionForeColor.DevExColors);
            // The gradient mode is copied as stored; it is not a color entry, so no DevExColors
            // lookup applies.
            CurrentTheme.SingleViewerGradientMode = lookAndFeelProperties.SingleViewerGradientMode;
            CurrentTheme.SingleViewerTitleBackColor = lookAndFeelProperties.SingleViewerTitleBackColor.DevExColors == 0 ? lookAndFeelProperties.SingleViewerTitleBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SingleViewerTitleBackColor.DevExColors);
            CurrentTheme.SingleViewerTitleBackColorGradient = lookAndFeelProperties.SingleViewerTitleBackColorGradient.DevExColors == 0 ? lookAndFeelProperties.SingleViewerTitleBackColorGradient.Color : CurrentTheme.GetColor(lookAndFeelProperties.SingleViewerTitleBackColorGradient.DevExColors);
            CurrentTheme.SingleViewerActiveTitleBackColor = lookAndFeelProperties.SingleViewerActiveTitleBackColor.DevExColors == 0 ? lookAndFeelProperties.SingleViewerActiveTitleBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.SingleViewerActiveTitleBackColor.DevExColors);
            CurrentTheme.SingleViewerActiveTitleBackColorGradient = lookAndFeelProperties.SingleViewerActiveTitleBackColorGradient.DevExColors == 0 ? lookAndFeelProperties.SingleViewerActiveTitleBackColorGradient.Color : CurrentTheme.GetColor(lookAndFeelProperties.SingleViewerActiveTitleBackColorGradient.DevExColors);
            CurrentTheme.ThumbnailViewerBackColor = lookAndFeelProperties.ThumbnailViewerBackColor.DevExColors == 0 ? lookAndFeelProperties.ThumbnailViewerBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.ThumbnailViewerBackColor.DevExColors);
            CurrentTheme.ViewerScrollBarBackColor = lookAndFeelProperties.ViewerScrollBarBackColor.Color;
            CurrentTheme.ViewerScrollBarBackColor = lookAndFeelProperties.ViewerScrollBarBackColor.DevExColors == 0 ? lookAndFeelProperties.ViewerScrollBarBackColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.ViewerScrollBarBackColor.DevExColors);
            // StatusBarForeColor is the last entry copied. A new themable color needs its own line
            // here following the same pattern, or it keeps the ThemeSettings default.
            CurrentTheme.StatusBarForeColor = lookAndFeelProperties.StatusBarForeColor.DevExColors == 0 ? lookAndFeelProperties.StatusBarForeColor.Color : CurrentTheme.GetColor(lookAndFeelProperties.StatusBarForeColor.DevExColors);
        }

    }
}
