/*
 * Overrides the drop-down opened and closed hooks with empty bodies. Neither the ComboBox events
 * nor the UiServices call from RecorderComboBox happen on those events.
 */
using System;
using System.Windows.Controls;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Windows.Data;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// Recorder panel macros list
    /// </summary>
    internal class RecorderPanelComboBox: RecorderComboBox
    {
        protected override void OnDropDownClosed(EventArgs e)
        {
        }

        protected override void OnDropDownOpened(EventArgs e)
        {
        }

    }
}
