/*
 * Tests the RasterDesign add-on's ribbon settings and image insertions after loading it through
 * CadHost.Runner, optionally with a drawing passed by --drawing. AllNames joins every
 * variable-name list, so the settings tests cover every setting. Listener records each name whose
 * change it is told of. Other picks a value that differs from the current one, so a write shows on
 * read-back. The settings are read through static managers, and each test loads the add-on again
 * before using them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.RasterDesign.ApplicationServices;
using Autodesk.RasterDesign.ManageView;
using Xunit;

namespace RasterDesign.Tests
{
    /// <summary>
    /// The add-on is loaded through the CadHost runner first, as the host loads it; the ribbon's calls
    /// (part 027) then go to its settings and insertions.
    /// </summary>
    public class RibbonSettingsTests
    {
        /// <summary>
        /// The add-on is expected beside the test assembly.
        /// </summary>
        static readonly string Plugin = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Autodesk.RasterDesign.dll");

        static readonly string[] AllNames = new[]
        {
            RSnapVariables.RSNAP_VARIABLE_NAMES, IbVariables.IB_VARIABLE_NAMES, RemVariables.REM_VARIABLE_NAMES, SkVariables.SK_VARIABLE_NAMES,
            VtVariables.VT_VARIABLE_NAMES, MgVariables.MG_VARIABLE_NAMES, ImVariables.IM_VARIABLE_NAMES
        }.SelectMany(n => n).ToArray();

        class Listener : AeciIValueReactor
        {
            public readonly List<string> Heard = new List<string>();

            public void valueChange(string appName)
            {
                Heard.Add(appName);
            }
        }

        /// <summary>Runs the host with the add-on; the returned writer keeps getting the command line's messages.</summary>
        static StringWriter Load(string drawingText = null, bool readOnly = false)
        {
            var args = new List<string>();
            string drawing = null;
            if (drawingText != null)
            {
                // GetTempFileName creates the file, which is then filled with the drawing text.
                drawing = Path.GetTempFileName();
                File.WriteAllText(drawing, drawingText);
                if (readOnly)
                    File.SetAttributes(drawing, FileAttributes.ReadOnly);
                args.Add("--drawing");
                args.Add(drawing);
            }
            args.Add(Plugin);
            var output = new StringWriter();
            // The runner reads an empty input and is expected to return 0.
            Assert.Equal(0, CadHost.Runner.Run(args.ToArray(), new StringReader(""), output));
            if (drawing != null)
            {
                // The read-only attribute has to be cleared first, because File.Delete fails on a
                // read-only file.
                File.SetAttributes(drawing, FileAttributes.Normal);
                File.Delete(drawing);
            }
            return output;
        }

        /// <summary>The value that differs from the current one, written the way the ribbon writes it.</summary>
        static object Other(object current)
        {
            switch (current)
            {
                // Examples: true gives false, 3 gives 4 and 1.5 gives 2.0.
                case bool b: return !b;
                case int i: return i + 1;
                case double d: return d + 0.5;
                // An enum choice of 0 gives 1, and a choice of 1 gives 0.
                default: return 1 - Convert.ToInt32(current); // enums: the ribbon writes the choice as int
            }
        }

        [Fact]
        public void LoadingThroughTheRunnerRegistersEverySetting()
        {
            Load();
            // Every known name has a value after loading, and an unknown name gives null.
            Assert.All(AllNames, name => Assert.NotNull(AeciRibbonDataManager.getValue(name)));
            Assert.Null(AeciRibbonDataManager.getValue("NoSuchSetting"));
        }

        [Fact]
        public void SetValueWritesEachSettingAndItsListenerHearsTheChange()
        {
            Load();
            var listener = new Listener();
            foreach (string name in AllNames)
            {
                // The listener is added just before each write, so Heard should list the names in
                // AllNames order.
                AeciRibbonEventManager.addListener(listener, name);
                object value = Other(AeciRibbonDataManager.getValue(name));
                AeciRibbonDataManager.setValue(name, value);
                // The values are compared as doubles because the read-back value may have a
                // different type from the one written, such as an enum for an int.
                Assert.Equal(Convert.ToDouble(value), Convert.ToDouble(AeciRibbonDataManager.getValue(name)));
            }
            Assert.Equal(AllNames, listener.Heard);
            // part 027 writes the delete option as int 0 or 1 and reads it back with an (int) cast
            AeciRibbonDataManager.setValue("DeleteVectorOption", 1);
            Assert.Equal(1, (int)AeciRibbonDataManager.getValue("DeleteVectorOption"));
            // Writing an unknown name must not throw. Of the two writes after the loop, exactly
            // one more change is expected to be heard.
            AeciRibbonDataManager.setValue("NoSuchSetting", true);
            Assert.Equal(AllNames.Length + 1, listener.Heard.Count);
        }

        [Fact]
        public void ReadOnlyDrawingRefusesChangesAndSaysSo()
        {
            // The drawing holds a single SYSVAR line and is marked read-only before the run.
            StringWriter output = Load("SYSVAR VTFPS 7\n", readOnly: true);
            var listener = new Listener();
            AeciRibbonEventManager.addListener(listener, "UseRSnap");
            object before = AeciRibbonDataManager.getValue("UseRSnap");
            AeciRibbonDataManager.setValue("UseRSnap", Other(before));
            // The refused write leaves the value unchanged and the listener silent.
            Assert.Equal(before, AeciRibbonDataManager.getValue("UseRSnap"));
            Assert.Empty(listener.Heard);
            Assert.Contains("cannot be changed: the drawing is read-only", output.ToString());
        }

        [Fact]
        public void InsertionsAreTheDrawingsImages()
        {
            // Two IMAGE lines surround a SYSVAR line. The insertions expected are the two image
            // names in drawing order, and the SYSVAR line adds none.
            Load("IMAGE 2A site-plan.tif\nSYSVAR VTFPS 7\nIMAGE 2B survey-1998.tif\n");
            ArrayList insertions = InsertionManage.GetInsertions(false);
            Assert.Equal(new[] { "site-plan.tif", "survey-1998.tif" }, insertions.Cast<ImageInsertion>().Select(i => i.Name));
            // Passing true gives the same count for this drawing.
            Assert.Equal(2, InsertionManage.GetInsertions(true).Count);
        }
    }
}
