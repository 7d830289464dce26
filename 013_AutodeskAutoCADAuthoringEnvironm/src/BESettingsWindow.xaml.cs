/*
 * Lets the user edit block editor settings and writes them back to AutoCAD. The settings are
 * system variables plus four constraint colors kept by AcAeUtilities. The constructor prepares the
 * color combo boxes and fills every control through LoadSettings, ignoring load errors. OK saves
 * through SaveSettings and closes, Cancel closes without saving, and Reset only puts default
 * values into the controls. The parameter font is stored as one string holding a name and an
 * optional style suffix, which GetFontNameAndStyle parses and GetFontString builds. The two size
 * text boxes are clamped to 1..255 when they lose focus.
 */
using System;
using System.Windows;
using System.Windows.Input;
using System.Windows.Controls;
using System.Collections.Generic;
using System.Linq;
using System.Diagnostics.CodeAnalysis;

using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;

using W = System.Windows;


using CDT = Autodesk.AutoCAD.Windows.ColorDialog;
using Autodesk.AutoCAD.Windows.Data;
using System.Windows.Automation;
using AcCo = Autodesk.AutoCAD.Colors;
using System.Windows.Media;


namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    /// <summary>
    /// Interaction logic for BESettingsWindow.xaml
    /// </summary>
    public partial class BESettingsWindow : Window
    {
        /// <summary>
        /// Lower-case style suffixes that end the BPARAMETERFONT string. Parsing compares them
        /// against a lower-cased copy of the string, so they must stay lower case.
        /// </summary>
        private const string msBold = "bold";
        private const string msBoldItalic = "bold italic";
        private const string msItalic = "italic";

        /// <summary>
        /// Text a size box held when it got focus, restored by TextBox_LostFocus if the new text
        /// does not parse. Both size boxes share this one field.
        /// </summary>
        private String msPrevioursText;

        #region constructor & event handlers+
        public BESettingsWindow()
        {
            // Set before InitializeComponent, which creates the color combo boxes declared in
            // XAML.
            ColorComboBox.CommonColors = null;
            InitializeComponent();
            InitializeComboBoxes();

            // Load settings
            try
            {
                // If any read throws partway through, the controls not yet filled keep their XAML
                // values.
                LoadSettings();
            }
            catch (System.Exception) // don't respond to any erros in loading the settings
            {
            }

            // Routes the Help command to OnHelp; HelpCanExecute always enables it.
            CommandBindings.Add(new CommandBinding(ApplicationCommands.Help,
                OnHelp, HelpCanExecute));
        }

        //handle the Help canexecute HelpCanExecute 
        private void HelpCanExecute(object sender, CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = true;
        }


        private void BESettingsWindow_KeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // Moving focus to OK first raises LostFocus on a size box being edited, so its text is
            // clamped or restored before SaveSettings parses it. Escape closes without saving.
            if (e.Key == Key.Enter)
            {
                mOkBtn.Focus();
                OnOk(null, null);
                return;
            }

            if (e.Key == Key.Escape)
                OnCancel(null, null);
        }

        private void TextBox_GotFocus(object sender, RoutedEventArgs e)
        {
            msPrevioursText = ((TextBox)sender).Text;
        }

        private void TextBox_LostFocus(object sender, RoutedEventArgs e)
        {
            TextBox tbox = (TextBox)sender;
            try
            {
                // Out-of-range numbers are clamped: "300" becomes "255", and "0" or "-5" becomes
                // "1". Non-numeric or overflowing text makes int.Parse throw, and the catch
                // restores the earlier text.
                int size = int.Parse(tbox.Text);
                if (size < 1)
                    tbox.Text = "1";
                else if (size > 255)
                    tbox.Text = "255";
            }
            catch
            {
                tbox.Text = msPrevioursText;
            }
        }
        #endregion


        private void InitializeComboBoxes()
        {
            // The parameter and grip colors offer only the ACI tab, while the four constraint
            // colors also offer true color.
            mcbParamColor.SetColorTabs(CDT.ColorTabs.ACITab);
            mcbGripColor.SetColorTabs(CDT.ColorTabs.ACITab);
            mcbUnConst.SetColorTabs(CDT.ColorTabs.ACITab | CDT.ColorTabs.TrueColorTab);
            mcbFullyConst.SetColorTabs(CDT.ColorTabs.ACITab | CDT.ColorTabs.TrueColorTab);
            mcbPartConst.SetColorTabs(CDT.ColorTabs.ACITab | CDT.ColorTabs.TrueColorTab);
            mcbOverConst.SetColorTabs(CDT.ColorTabs.ACITab | CDT.ColorTabs.TrueColorTab);
        }

        private void LoadSettings()
        {
            AcCo.ColorConverter converter = new AcCo.ColorConverter();

            // GetSysVarSafe returns the variable's value, or the given ACI color if reading fails;
            // the converter then turns the result into a Color.
            mcbParamColor.CurrentColor = (AcCo.Color)converter.ConvertFrom(GetSysVarSafe("BPARAMETERCOLOR", Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, (short)170)));
            mcbGripColor.CurrentColor  = (AcCo.Color)converter.ConvertFrom(GetSysVarSafe("BGRIPOBJCOLOR", Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, (short)141)));

            mcbUnConst.CurrentColor = Autodesk.AutoCAD.Internal.AcAeUtilities.GetBeditConstraintColor(AcAeUtilities.ConstraintType.Undefined);
            mcbFullyConst.CurrentColor = Autodesk.AutoCAD.Internal.AcAeUtilities.GetBeditConstraintColor(AcAeUtilities.ConstraintType.Full);
            mcbPartConst.CurrentColor = Autodesk.AutoCAD.Internal.AcAeUtilities.GetBeditConstraintColor(AcAeUtilities.ConstraintType.Partial);
            mcbOverConst.CurrentColor = Autodesk.AutoCAD.Internal.AcAeUtilities.GetBeditConstraintColor(AcAeUtilities.ConstraintType.Confilct);

            // A BPTEXTHORIZONTAL value of 1 selects index 0 and any other value selects index 1;
            // SaveSettings uses the reverse mapping.
            mcbTextAlignment.SelectedIndex = ((short)GetSysVarSafe("BPTEXTHORIZONTAL", 0) == 1) ? 0 : 1;

            string fontString = (string)GetSysVarSafe("BPARAMETERFONT", string.Empty);
            Autodesk.AutoCAD.Windows.Data.UIFontInfo fontInfo;
            AcadFontStyle fontStyle;
            GetFontNameAndStyle(fontString, out fontInfo, out fontStyle);
            // The parsed font is selected only if the combo holds it; otherwise the first item is
            // used, while the style still comes from the parsed string.
            if (fontInfo != null && mcbFontName.Items.Contains(fontInfo))
            {
                mcbFontName.SelectedItem = fontInfo;
            }
            else
            {
                mcbFontName.SelectedIndex = 0;
            }
            // The font style is set after the font name because FontName_SelectionChanged resets
            // the style index. The combo's item order must match the AcadFontStyle values.
            mcbFontStyle.SelectedIndex = (int)fontStyle;

            mtbParamSize.Text = GetSysVarSafe("BPARAMETERSIZE", 12).ToString();
            mtbGripSize.Text = GetSysVarSafe("BGRIPOBJSIZE", 8).ToString();


            // Each box is checked only when its variable equals exactly 1.
            mcbDpHighlight.IsChecked = ((short)GetSysVarSafe("BDEPENDENCYHIGHLIGHT", (short)1) == 1);
            mcbMarkDisplay.IsChecked = ((short)GetSysVarSafe("BTMARKDISPLAY", (short)1) == 1);
            mcbActionBar.IsChecked = ((short)GetSysVarSafe("BACTIONBARMODE", (short)1) == 1);

        }

        /// <summary>
        /// Lower-cases the string, strips a known style suffix, trims the name and drops a trailing
        /// ".shx" before looking the name up. An empty string, or a name the lookup does not find,
        /// gives Simplex in Regular style.
        /// </summary>
        private void GetFontNameAndStyle(
            string                   fontString,
            out UIFontInfo           fontInfo,
            out AcadFontStyle        fontStyle)
        {
            fontInfo = null;
            fontStyle = AcadFontStyle.Regular;

            if (!string.IsNullOrEmpty(fontString))
            {
                fontString = fontString.ToLower();
                int length = fontString.Length;
                // Worked example: "Arial Bold Italic" becomes "arial bold italic" (17 chars). It
                // does not end with "bold" but does end with "bold italic", so the length becomes
                // 17-11=6, and "arial " trims to "arial".
                if (fontString.EndsWith(msBold, StringComparison.Ordinal
                ))
                {
                    fontStyle = AcadFontStyle.Bold;
                    length -= msBold.Length;
                }
                else if (fontString.EndsWith(msBoldItalic, StringComparison.Ordinal
            )
                )
                {
                    fontStyle = AcadFontStyle.BoldItalic;
                    length -= msBoldItalic.Length;
                }
                else if (fontString.EndsWith(msItalic, StringComparison.Ordinal
                ))
                {
                    fontStyle = AcadFontStyle.Italic;
                    length -= msItalic.Length;
                }
                else
                {
                    fontStyle = AcadFontStyle.Regular;
                }

                string fontName = fontString.Substring(
                    0,
                    length
                    ).TrimEnd();
                // A shape font name such as "txt.shx" is looked up as "txt".
                if (fontName.EndsWith(".shx", StringComparison.Ordinal
                ))
                {
                    fontName = fontName.Substring(0, fontName.Length - 4);
                }
                fontInfo = UIFontInfo.GetFontInfo(fontName);
            }

            if (fontInfo == null)
            {
                fontInfo = UIFontInfo.GetFontInfo("Simplex"
            );
                fontStyle = AcadFontStyle.Regular
            ;
            }
        }

        /// <summary>
        /// Each system variable is written separately and its failure is ignored, so one bad write
        /// does not stop the others. It always returns true, so OnOk always closes.
        /// </summary>
        private bool SaveSettings()
        {
            AcCo.ColorConverter converter = new AcCo.ColorConverter();

            SetSysVarSafe("BPARAMETERCOLOR", converter.ConvertTo(mcbParamColor.CurrentColor, typeof(string)));
            SetSysVarSafe("BGRIPOBJCOLOR", converter.ConvertTo(mcbGripColor.CurrentColor, typeof(string)));

            // All four constraint colors share one try block, so an exception skips the colors
            // after it.
            try
            {
                AcAeUtilities.SetBeditConstraintColor(AcAeUtilities.ConstraintType.Undefined, mcbUnConst.CurrentColor);
                AcAeUtilities.SetBeditConstraintColor(AcAeUtilities.ConstraintType.Full, mcbFullyConst.CurrentColor);
                AcAeUtilities.SetBeditConstraintColor(AcAeUtilities.ConstraintType.Partial, mcbPartConst.CurrentColor);
                AcAeUtilities.SetBeditConstraintColor(AcAeUtilities.ConstraintType.Confilct, mcbOverConst.CurrentColor);
            }
            catch // don't respond to errors in saving
            {
            } 

            SetSysVarSafe("BPTEXTHORIZONTAL", (short)(mcbTextAlignment.SelectedIndex == 0 ? 1 : 0));

            string fontString = GetFontString(
                ((Autodesk.AutoCAD.Windows.Data.UIFontInfo)mcbFontName.SelectedItem).Name,
                (AcadFontStyle)(mcbFontStyle.SelectedIndex));
            SetSysVarSafe("BPARAMETERFONT", fontString);


            // short.Parse relies on LostFocus having kept the text within 1..255.
            SetSysVarSafe("BPARAMETERSIZE", short.Parse(mtbParamSize.Text));
            SetSysVarSafe("BGRIPOBJSIZE", short.Parse(mtbGripSize.Text));

            SetSysVarSafe("BDEPENDENCYHIGHLIGHT", (short)(mcbDpHighlight.IsChecked.GetValueOrDefault() ? 1 : 0));
            SetSysVarSafe("BTMARKDISPLAY", (short)(mcbMarkDisplay.IsChecked.GetValueOrDefault() ? 1 : 0));
            SetSysVarSafe("BACTIONBARMODE", (short)(mcbActionBar.IsChecked.GetValueOrDefault() ? 1 : 0));
            return true;
        }


        /// <summary>
        /// Reverses GetFontNameAndStyle by appending a space and the suffix, e.g. "Arial" with
        /// Italic gives "Arial italic". Regular returns the bare name, and a value outside the four
        /// styles gives an empty string.
        /// </summary>
        private string GetFontString(
            string     fontName,
            AcadFontStyle fontStyle)
        {
            switch (fontStyle)
            {
                case AcadFontStyle.Bold
            :
                    return fontName + " " + msBold;
                case AcadFontStyle.BoldItalic
            :
                    return fontName + " " + msBoldItalic;
                case AcadFontStyle.Italic
            :
                    return fontName + " " + msItalic;
                case AcadFontStyle.Regular
            :
                    return fontName;
                default
            :
                    return string.Empty;
            }
        }

        /// <summary>
        /// Changes only the controls; nothing is written until OK runs SaveSettings.
        /// </summary>
        private void OnReset(object sender, RoutedEventArgs e)
        {
            mcbParamColor.CurrentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(
                ColorMethod.ByAci, (short)170);
            mcbGripColor.CurrentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(
               ColorMethod.ByAci, (short)141);

            mcbUnConst.CurrentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(
               ColorMethod.ByAci, (short)7);
            mcbFullyConst.CurrentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(
               ColorMethod.ByAci, (short)6);
            mcbPartConst.CurrentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(
               ColorMethod.ByAci, (short)5);
            mcbOverConst.CurrentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(
               ColorMethod.ByAci, (short)1);

            mcbTextAlignment.SelectedIndex = 0;

            Autodesk.AutoCAD.Windows.Data.UIFontInfo fontInfo;
            AcadFontStyle fontStyle;
            // Parsing "Simplex" always yields Regular style, or the Simplex fallback.
            GetFontNameAndStyle("Simplex", out fontInfo, out fontStyle);
            if (fontInfo != null && mcbFontName.Items.Contains(fontInfo))
            {
                mcbFontName.SelectedItem = fontInfo;
            }
            else
            {
                mcbFontName.SelectedIndex = 0;
            }
            mcbFontStyle.SelectedIndex = (int)fontStyle;

            mtbParamSize.Text = "12";
            mtbGripSize.Text = "8";

            mcbDpHighlight.IsChecked = true;
            mcbMarkDisplay.IsChecked = true;
            mcbActionBar.IsChecked = true;          
        }

        private void FontName_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            // This handler can fire while InitializeComponent is still assigning fields, so it
            // returns until both combos exist.
            if (mcbFontStyle == null || mcbFontName == null) return;
            // Each font change resets the style selection to index 3.
            mcbFontStyle.SelectedIndex = 3;
            UIFontInfo fontInfo = mcbFontName.SelectedItem as UIFontInfo;
            // Style selection is enabled only for TrueType fonts.
            mcbFontStyle.IsEnabled = fontInfo != null && fontInfo.IsTrueType;
        }


        private void OnOk(object sender, RoutedEventArgs e)
        {
            if (!SaveSettings())
                return;
            DialogResult = true;
            Close();
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
            Close();
        }


        private void OnHelp(object sender, RoutedEventArgs e)
        {
            // Opens the help topic named for this dialog and marks the command handled.
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, /* use Default */ "BlockEditorSettingsDialog");
            e.Handled = true;
        }


        /// <summary>
        /// Any exception from reading the variable yields the given default, whose type can differ
        /// from the variable's own type.
        /// </summary>
        private static object GetSysVarSafe(string name, object defaultValue)
        {
            try
            {
                return Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable(name);
            }
            catch
            {
                return defaultValue;
            }
        }
        /// <summary>
        /// Write failures are swallowed, so the caller cannot tell whether a value was stored.
        /// </summary>
        private static void SetSysVarSafe(string name, object value)
        {
            try
            {
                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable(name, value);
            }
            catch
            {
            }
        }


    }
}
