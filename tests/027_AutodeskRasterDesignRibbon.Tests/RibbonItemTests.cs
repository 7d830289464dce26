/*
 * Loads the Raster Design ribbon plug-in through CadHost.Runner, on a text drawing listing images,
 * after a registry LOADER value has been pointed at a resource assembly. The tests then drive
 * ribbon items against the named settings of AeciRibbonDataManager. An item's write goes into a
 * setting, and setValue from elsewhere reaches the item through AeciRibbonEventManager listeners.
 * Most tests call Load first, then take either a copy made by Live or a shared instance from
 * BindingsMgd or RDComboMgd. Those shared instances and the settings are static, so a test
 * compares against values read at run time instead of assuming defaults.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.RasterDesign.ManageView;
using Autodesk.RasterDesign.Ribbon;
using Xunit;

namespace RasterDesignRibbon.Tests
{
    /// <summary>
    /// The ribbon items are loaded through the CadHost runner, as the host loads the plug-in, with the
    /// resource assembly registered where RibbonArx looks for it. The ribbon itself (WPF) doesn't run
    /// here: each test does what the ribbon does with an item - copy it from its definition, or take the
    /// shared instance that the definitions bind to - and then what a user does (click, type, pick).
    /// </summary>
    public class RibbonItemTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        /// <summary>
        /// The key is opened under HKEY_CURRENT_USER, where the LOADER value holds the resource
        /// assembly's path.
        /// </summary>
        const string LoaderKey = @"Software\CadHost\Applications\AeciRibbonRes";

        /// <summary>
        /// Counts notifications: each valueChange call appends the name it was given.
        /// </summary>
        class Listener : AeciIValueReactor
        {
            public readonly List<string> Heard = new List<string>();

            public void valueChange(string appName)
            {
                Heard.Add(appName);
            }
        }

        /// <summary>Registers the resource assembly and runs the host with the plug-in; returns the command line's output.
        /// With ribbonInput, the host also makes the items of the ribbon file and RIBBON takes the user's actions from it.</summary>
        static StringWriter Load(string drawingText = "IMAGE 2A site-plan.tif\nIMAGE 2B survey-1998.tif\n", string loader = "AeciRibbonRes.dll", string ribbonInput = null)
        {
            // CreateSubKey opens or creates the key; the value must be written before the run so
            // the plug-in finds it while loading.
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(LoaderKey))
                key.SetValue("LOADER", Path.Combine(Dir, loader));
            // The default drawing text lists two IMAGE records, which the image combo tests read
            // back by name.
            string drawing = Path.GetTempFileName();
            File.WriteAllText(drawing, drawingText);
            var output = new StringWriter();
            var args = new List<string> { "--drawing", drawing, Path.Combine(Dir, "Autodesk.RasterDesign.Ribbon.dll") };
            // Only with ribbonInput does the run add the ribbon file and RIBBON, which then reads
            // its actions from that text; otherwise the input is empty.
            if (ribbonInput != null)
                args.AddRange(new[] { "--ribbon", Path.Combine(Dir, "raster.ribbon.txt"), "RIBBON" });
            int status = CadHost.Runner.Run(args.ToArray(), new StringReader(ribbonInput ?? ""), output);
            File.Delete(drawing);
            // A nonzero status fails the test with the host's output as the message.
            Assert.True(status == 0, output.ToString());
            return output;
        }

        /// <summary>
        /// Reproduces how the ribbon makes a live item: a new instance filled by CopyFrom from the
        /// definition.
        /// </summary>
        static T Live<T>(T definition) where T : Autodesk.Windows.RibbonItem, new()
        {
            var item = new T();
            item.CopyFrom(definition);
            return item;
        }

        [Fact]
        public void LoadingReadsTheItemTextsFromTheRegisteredResourceAssembly()
        {
            Load();
            var group = new RDRadioButtonGroup_ImageDetach();
            Assert.Equal(new[] { "Ask before detaching", "Always detach", "Never detach" }, group.BindingItems.Select(i => i.Text));
            Assert.Equal("Image detach", group.Text);
            var box = Live(new RDTextBoxCont_Int { VarName = "RubWidth", ToolTipResName = "STR_ImageDetachCont_TitleToolTip" });
            Assert.Equal("Choose whether an image is detached: ask first, always or never", ((RDToolTip)box.ToolTip).Content);
            box.ToolTipResName = "STR_NoSuchText";
            // An unknown resource name leaves the tooltip with the text it already had.
            Assert.Equal("Choose whether an image is detached: ask first, always or never", ((RDToolTip)box.ToolTip).Content);

            // A LOADER that names no file leaves the plug-in loading, with the texts it had.
            Load(loader: "missing.dll");
            Assert.Equal("Keep the raster", new RDRadioButtonGroup_VToolsRemoval().BindingItems[0].Text);
        }

        [Fact]
        public void TheHostMakesTheRibbonFilesItemsAndTheUsersActionsWriteTheSettings()
        {
            // The settings are read before the run so the toggled values can be checked against
            // their inverses.
            bool stop = (bool)AeciRibbonDataManager.getValue("StopAtInt");
            bool respect = (bool)AeciRibbonDataManager.getValue("RespectDisplayOrder");
            // Each line names an item by number and a property to set; the assertions below check
            // the effect. Item 1 flips StopAtInt. Item 3 sets MaxJumpLength to 12.5. Item 4 takes
            // 4, then the rejected "abc". Item 5 picks never-detach. Item 7's second box flips
            // RespectDisplayOrder. Item 8 selects the second image.
            string output = Load(ribbonInput: "1 IsChecked\n3 VarValueString 12.5\n4 VarValueString 4\n4 VarValueString abc\n"
                + "5 BindingCurrent 3\n7 mItem1.IsChecked\n8 Current 2\n\n").ToString();
            Assert.Contains("Ribbon: 9 Autodesk.RasterDesign.Ribbon.RDButtonColorCont", output);
            Assert.Equal(!stop, AeciRibbonDataManager.getValue("StopAtInt"));
            Assert.Equal(12.5, AeciRibbonDataManager.getValue("MaxJumpLength"));
            // the number box drops what is no number
            Assert.Equal(4, AeciRibbonDataManager.getValue("RubWidth"));
            Assert.Equal(DetachMode.kNeverDetach, AeciRibbonDataManager.getValue("ImageDetachMode"));
            Assert.Equal(!respect, AeciRibbonDataManager.getValue("RespectDisplayOrder"));
            Assert.Contains("Ribbon: 8 Current = ImageInsertion \"survey-1998.tif\"", output);
        }

        [Fact]
        public void TheThemeFollowsTheColourThemeThatTheDrawingSets()
        {
            Load("SYSVAR COLORTHEME 1\n");
            // COLORTHEME 1 gives the light theme and 0 the dark one.
            Assert.False(new ARDRibbonThemeServices().IsDarkThemeActive());
            Load("SYSVAR COLORTHEME 0\n");
            Assert.True(new ARDRibbonThemeServices().IsDarkThemeActive());
        }

        /// <summary>The shared items are made with no drawing open: in a domain of their own, where the host has opened none.</summary>
        [Fact]
        public void SharedItemsAreMadeWithNoDrawingOpen()
        {
            // The new domain shares this domain's setup but has its own statics, and the host
            // hasn't opened a drawing there. Unload in finally removes it even when the callback
            // throws.
            AppDomain domain = AppDomain.CreateDomain("no drawing", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                // DoCallBack takes a static method, so the check runs with nothing captured from
                // this domain.
                domain.DoCallBack(MakeSharedItems);
            }
            finally
            {
                AppDomain.Unload(domain);
            }
        }

        static void MakeSharedItems()
        {
            if (RDComboMgd.instance_ImageInsertCombo.Images.Count != 0)
                throw new InvalidOperationException("images listed with no drawing open");
        }

        [Fact]
        public void ToggleShowsItsSettingWritesAClickAndFollowsAChangeElsewhere()
        {
            Load();
            RDRibbonToggleButton toggle = BindingsMgd.instance.StopAtInt;
            Assert.Equal((bool)AeciRibbonDataManager.getValue("StopAtInt"), toggle.IsChecked);
            // The click sets the opposite of what the toggle shows.
            bool clicked = !toggle.IsChecked;
            toggle.IsChecked = clicked;
            Assert.Equal(clicked, (bool)AeciRibbonDataManager.getValue("StopAtInt"));

            var listener = new Listener();
            AeciRibbonEventManager.addListener(listener, "StopAtInt");
            // A change made elsewhere must reach the toggle through its event subscription.
            AeciRibbonDataManager.setValue("StopAtInt", !clicked);
            Assert.Equal(!clicked, toggle.IsChecked);
            // showing the value from the add-in doesn't write it back (which would tell the change again)
            Assert.Single(listener.Heard);
        }

        [Fact]
        public void TextBoxShowsItsNumberFormattedWritesValidInputAndFollowsAChangeElsewhere()
        {
            Load();
            var box = Live(new RDTextBoxCont_Double { VarName = "MaxJumpLength", MinInputValue = 0, MaxInputValue = 100 });
            // The box shows four decimals, so 3.25 is shown as "3.2500".
            Assert.Equal(string.Format("{0:0.0000}", AeciRibbonDataManager.getValue("MaxJumpLength")), box.VarValueString);
            box.VarValueString = "12.5";
            Assert.Equal(12.5, (double)AeciRibbonDataManager.getValue("MaxJumpLength"));
            AeciRibbonDataManager.setValue("MaxJumpLength", 3.25);
            Assert.Equal("3.2500", box.VarValueString);
        }

        [Fact]
        public void TextBoxDropsInputOutOfItsRangeOrNotANumber()
        {
            Load();
            var box = Live(new RDTextBoxCont_Int { VarName = "RubWidth", MinInputValue = 1, MaxInputValue = 10 });
            AeciRibbonDataManager.setValue("RubWidth", 4);
            // Both limits are inclusive: 1 and 10 pass, while 0, 11 and non-numbers fail.
            Assert.True(box.ValidateTextContent("1") && box.ValidateTextContent("10"));
            Assert.False(box.ValidateTextContent("0") || box.ValidateTextContent("11") || box.ValidateTextContent("abc"));
            // Leading zeros are dropped: "007" is shown as "7".
            Assert.Equal("7", box.FormatTextContent("007"));
            box.VarValueString = "11";
            // Neither rejected value is written, so RubWidth stays 4 until the valid "10".
            box.VarValueString = "abc";
            Assert.Equal(4, (int)AeciRibbonDataManager.getValue("RubWidth"));
            box.VarValueString = "10";
            Assert.Equal(10, (int)AeciRibbonDataManager.getValue("RubWidth"));
        }

        [Fact]
        public void ItemWithADependencyIsEnabledByItsOtherSetting()
        {
            Load();
            var tolerance = Live(new RDTextBoxCont_Double { VarName = "ClosedLoopsTol", DependVarName = "AutoCloseLoops" });
            // By default the box is enabled while AutoCloseLoops is true; with DependCheckedEnable
            // false the relation is reversed.
            var inverted = Live(new RDTextBoxCont_Double { VarName = "ClosedLoopsTol", DependVarName = "AutoCloseLoops", DependCheckedEnable = false });
            AeciRibbonDataManager.setValue("AutoCloseLoops", false);
            Assert.False(tolerance.IsEnabled);
            Assert.True(inverted.IsEnabled);
            AeciRibbonDataManager.setValue("AutoCloseLoops", true);
            Assert.True(tolerance.IsEnabled);
            Assert.False(inverted.IsEnabled);
        }

        [Fact]
        public void RadioGroupMapsItsThreeChoicesOntoThePromptAndDeleteSettings()
        {
            Load();
            RDRadioButtonGroup_PromptOption group = RDComboMgd.instance_PromptOption;
            var items = group.BindingItems;
            // Per the assertions: the first choice means prompt on and always delete; the second
            // means always delete; the third means prompt off and never delete.
            group.BindingCurrent = items[2];
            Assert.False((bool)AeciRibbonDataManager.getValue("DisplayDeleteVectorPrompt"));
            Assert.Equal(VectorOptions.kNeverDelete, AeciRibbonDataManager.getValue("DeleteVectorOption"));
            group.BindingCurrent = items[1];
            Assert.Equal(VectorOptions.kAlwaysDelete, AeciRibbonDataManager.getValue("DeleteVectorOption"));
            group.BindingCurrent = items[0];
            Assert.True((bool)AeciRibbonDataManager.getValue("DisplayDeleteVectorPrompt"));
            Assert.Equal(VectorOptions.kAlwaysDelete, AeciRibbonDataManager.getValue("DeleteVectorOption"));

            // Writing both settings from elsewhere moves the selection, leaving only the third
            // item marked.
            AeciRibbonDataManager.setValue("DeleteVectorOption", 1);
            AeciRibbonDataManager.setValue("DisplayDeleteVectorPrompt", false);
            Assert.Same(items[2], group.BindingCurrent);
            Assert.Equal(new[] { false, false, true }, items.Select(i => i.IsSelectedForChange));
        }

        [Fact]
        public void ComboListsItsGroupsChoicesWritesThePickAndFollowsAChangeElsewhere()
        {
            Load();
            var combo = Live(new RDRibbonCombo_ImageDetach { Text = "Detach", IconName = "ImageDetach" });
            Assert.Equal("Detach", ((RDToolTip)combo.ToolTip).Content);
            Assert.Equal("ImageDetach", combo.IconName);

            RDRadioButtonGroup_ImageDetach list = RDComboMgd.instance_ImageDetach;
            var items = list.BindingItems;
            // The selected item's IndexValue equals ImageDetachMode read as an int.
            Assert.Equal((int)AeciRibbonDataManager.getValue("ImageDetachMode"), list.BindingCurrent.IndexValue);
            list.BindingCurrent = items[2];
            Assert.Equal(DetachMode.kNeverDetach, AeciRibbonDataManager.getValue("ImageDetachMode"));
            // The value 1 selects the second item.
            AeciRibbonDataManager.setValue("ImageDetachMode", 1);
            Assert.Same(items[1], list.BindingCurrent);
        }

        [Fact]
        public void CheckGroupShowsTheMergeOptionsWritesAClickAndFollowsAChangeElsewhere()
        {
            Load();
            RDCheckBoxGroup_MergeOptions group = RDComboMgd.instance_MergeOptions;
            // The three boxes are bound, in order, to the three setting names below.
            var boxes = new[] { group.mItem0, group.mItem1, group.mItem2 };
            string[] names = { "ExpandImageOnVectorMerge", "RespectDisplayOrder", "CreateNewRasterOnVectorMerge" };
            for (int i = 0; i < 3; i++)
            {
                Assert.Equal((bool)AeciRibbonDataManager.getValue(names[i]), boxes[i].IsChecked);
                boxes[i].IsChecked = !boxes[i].IsChecked;
                Assert.Equal(boxes[i].IsChecked, (bool)AeciRibbonDataManager.getValue(names[i]));
            }
            AeciRibbonDataManager.setValue("RespectDisplayOrder", !boxes[1].IsChecked);
            Assert.Equal((bool)AeciRibbonDataManager.getValue("RespectDisplayOrder"), boxes[1].IsChecked);
        }

        [Fact]
        public void ColourButtonShowsTheHighlightColourAndLeavesWritingToItsCommand()
        {
            Load();
            var colour = Live(new RDButtonColorCont());
            Assert.Equal((int)AeciRibbonDataManager.getValue("HiliteColor"), colour.VarValueInt);
            AeciRibbonDataManager.setValue("HiliteColor", 3);
            Assert.Equal(3, colour.VarValueInt);
            colour.VarValueInt = 5;
            Assert.Equal(3, (int)AeciRibbonDataManager.getValue("HiliteColor"));
        }

        [Fact]
        public void EnableMaskToggleRunsItsCommandOnAClickAndIsEnabledByTheActiveMask()
        {
            StringWriter output = Load();
            var toggle = new RDRibbonToggleButton_EnableMask();
            // what CopyFrom does for it, less the icons (WPF, which doesn't load under Mono)
            AeciRibbonEventManager.addListener(toggle, toggle.VarName);
            AeciRibbonEventManager.addListener(toggle, toggle.DependVarName);
            toggle.GetAllValuesFromRD();
            AeciRibbonDataManager.setValue("EnableMaskActive", false);
            Assert.False(toggle.IsEnabled);
            AeciRibbonDataManager.setValue("EnableMaskActive", true);
            Assert.True(toggle.IsEnabled);

            bool before = (bool)AeciRibbonDataManager.getValue("EnableSelectedMask");
            AeciRibbonDataManager.setValue("EnableSelectedMask", !before);
            Assert.Equal(!before, toggle.IsChecked);
            // A change made elsewhere updates the toggle without running its command.
            Assert.DoesNotContain("IENABLEMASK", output.ToString());
            // The click runs IENABLEMASK; the toggle doesn't write EnableSelectedMask itself, so
            // the setting keeps its earlier value.
            toggle.IsChecked = before;
            Assert.Contains("Command: IENABLEMASK", output.ToString());
            Assert.Equal(!before, (bool)AeciRibbonDataManager.getValue("EnableSelectedMask"));
        }

        [Fact]
        public void ImageInsertionComboListsTheDrawingsImagesAndFollowsItsEvents()
        {
            Load();
            var combo = new ImageInsertionCombo();
            // The images are listed in drawing order, and the first one starts as current.
            Assert.Equal(new[] { "site-plan.tif", "survey-1998.tif" }, combo.Images.Cast<ImageInsertion>().Select(i => i.Name));
            Assert.Same(combo.Images[0], combo.Current);

            // Loading another drawing doesn't update the existing combo until
            // RefreshImageInsertion is dispatched.
            Load("IMAGE 30 aerial.tif\n");
            AeciRibbonEventManager.dispatchEvent("RefreshImageInsertion");
            Assert.Equal("aerial.tif", combo.Current.Name);
            Assert.Single(combo.Images);
            // EmptyImageInsertion clears the list, and RefreshInsertionForErase reads the
            // drawing's image again.
            AeciRibbonEventManager.dispatchEvent("EmptyImageInsertion");
            Assert.Empty(combo.Images);
            AeciRibbonEventManager.dispatchEvent("RefreshInsertionForErase");
            Assert.Single(combo.Images);
        }
    }
}
