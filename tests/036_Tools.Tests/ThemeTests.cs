/*
 * Checks that the themes manager reads a theme's look-and-feel file by theme name, and that it
 * falls back to a default ThemeSettings when the theme is missing or its file cannot be read. Each
 * test gets a new manager whose themes folder is uniquely named under the redirected settings
 * folder; ThemeFile creates the per-theme subfolders, and Dispose removes the whole tree. Files
 * are written with LookAndFeelProperties.Save and read through LoadTheme, then compared against
 * CurrentTheme or against a freshly constructed ThemeSettings.
 */
using System;
using System.Drawing;
using System.IO;
using Galtarix.VRS.Administration.Console.Tools;
using Xunit;

namespace Tools.Tests
{
    public class ThemeTests : IDisposable
    {
        readonly ThemesManager m_themes;

        public ThemeTests()
        {
            // Touching TestEnvironment runs its static constructor, so the settings folder is
            // redirected before ThemesManager is first used.
            TestEnvironment.Init();
            m_themes = ThemesManager.CreateInstance();
            // The "N" GUID format gives 32 hex digits with no hyphens, so each test instance has
            // its own folder and no theme leaks between tests sharing the settings root.
            m_themes.ThemesFolder = Path.Combine(TestEnvironment.AppData, "Themes" + Guid.NewGuid().ToString("N"));
        }

        public void Dispose()
        {
            Directory.Delete(m_themes.ThemesFolder, true);
        }

        /// <summary>
        /// Builds the path LoadTheme looks for: for "Dark" it creates ThemesFolder/Dark and returns
        /// ThemesFolder/Dark/Dark.ESkin.
        /// </summary>
        string ThemeFile(string theme)
        {
            string folder = Path.Combine(m_themes.ThemesFolder, theme);
            Directory.CreateDirectory(folder);
            return Path.Combine(folder, theme + ".ESkin");
        }

        [Fact]
        public void ThemeThatIsNotInstalledFallsBackToTheDefaultLook()
        {
            LookAndFeelProperties dark = new LookAndFeelProperties();
            dark.SelectionColor = new EclipseColor(Color.Red);
            dark.Save(ThemeFile("Dark"));

            m_themes.LoadTheme("Dark");
            Assert.Equal(Color.Red.ToArgb(), m_themes.CurrentTheme.SelectionColor.ToArgb());

            // Loading a missing theme after "Dark" must replace the red selection colour with the
            // default, not keep the previous theme's values.
            m_themes.LoadTheme("Sepia");
            Assert.Equal("Sepia", m_themes.CurrentTheme.Name);
            Assert.Equal(new ThemeSettings().SelectionColor, m_themes.CurrentTheme.SelectionColor);
        }

        [Fact]
        public void SavedLookAndFeelIsLoadedWithColoursFontsAndThemeColours()
        {
            LookAndFeelProperties saved = new LookAndFeelProperties();
            saved.PerformanceText = new EclipseColor(Color.FromArgb(10, 20, 30));
            saved.DocumentCaptionFont = new Font(FontFamily.GenericSansSerif, 12F, FontStyle.Italic);
            saved.SingleViewerGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Horizontal;
            saved.Save(ThemeFile("Night"));

            m_themes.LoadTheme("Night");

            ThemeSettings theme = m_themes.CurrentTheme;
            Assert.Equal(Color.FromArgb(10, 20, 30).ToArgb(), theme.PerformanceText.ToArgb());
            Assert.Equal(12F, theme.DocumentCaptionFont.Size);
            Assert.Equal(FontStyle.Italic, theme.DocumentCaptionFont.Style);
            Assert.Equal(System.Drawing.Drawing2D.LinearGradientMode.Horizontal, theme.SingleViewerGradientMode);
            // Theme colours are stored by name and taken from the theme.
            Assert.Equal(theme.GetColor(DevExColors.Highlight), theme.BatchesListItems);
        }

        [Fact]
        public void DamagedLookAndFeelFileKeepsTheDefaultLook()
        {
            // A skeleton file with no members: every member but the status bar colour is required.
            string file = ThemeFile("Broken");
            // Writes a file that holds only the root element, so reading it fails on the required
            // members.
            LookAndFeelProperties.CreateEmptyFile<LookAndFeelProperties>(file, "LookAndFeelProperties");

            m_themes.LoadTheme("Broken");

            Assert.Equal("Broken", m_themes.CurrentTheme.Name);
            // A default PerformanceText shows the failed read left the whole theme at defaults
            // while the requested name is still kept.
            Assert.Equal(new ThemeSettings().PerformanceText, m_themes.CurrentTheme.PerformanceText);
        }
    }
}
