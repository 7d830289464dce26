// Stand-in for the CAD system: the block authoring task dialogs of the host's resource file (ids in
// AcadTaskDialogs): title, text and buttons (1 OK, 2 Cancel, or the dialog's own).
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Internal
{
    internal static class AuthoringTaskDialogs
    {
        private static readonly Dictionary<int, (string Title, string Text, (int Id, string Label)[] Buttons)> Dialogs = new Dictionary<int, (string, string, (int, string)[])>
        {
            { 10, ("Lookup Table", "A lookup parameter must be defined before the lookup table can be edited.", new[] { (1, "OK") }) },
            { 11, ("Lookup Table", "No errors found.", new[] { (1, "OK") }) },
            { 20, ("Block Properties Table", "The value contains a character that is not allowed.", new[] { (1, "OK") }) },
            { 21, ("Block Properties Table", "The value is not in the value set of the parameter.", new[] { (1, "OK") }) },
            { 22, ("Block Properties Table", "No errors found.", new[] { (1, "OK") }) },
            { 23, ("Block Properties Table", "A cell does not match the constant value of its property.", new[] { (1, "OK") }) },
            { 24, ("Block Properties Table", "The table has duplicate rows.", new[] { (2401, "Delete duplicate rows"), (2, "Keep them") }) },
            { 25, ("Block Properties Table", "A parameter or property of a column is not found in the block.", new[] { (1, "OK") }) },
            { 26, ("Block Properties Table", "A cell is empty.", new[] { (1, "OK") }) },
            { 27, ("Block Properties Table", "The current values of the block do not match a row of the table.", new[] { (2701, "Add a row"), (2, "Do not add") }) },
            { 28, ("Block Properties Table", "A value is not in the value set of its parameter.", new[] { (2801, "Update the value"), (2, "Keep it") }) },
            { 29, ("Block Properties Table", "A value is not in the value set of its read-only parameter.", new[] { (1, "OK") }) },
            { 30, ("Block Properties Table", "A cell could not be evaluated.", new[] { (1, "OK") }) },
            { 31, ("Block Properties Table", "The table has errors.", new[] { (3101, "Save the table anyway"), (2, "Go back and fix them") }) },
            { 32, ("Block Properties Table", "Some pasted values are not valid.", new[] { (3201, "Continue pasting"), (2, "Stop") }) },
        };

        internal static Autodesk.Windows.TaskDialog Create(int id)
        {
            if (!Dialogs.TryGetValue(id, out var found))
                return null;
            var dialog = new Autodesk.Windows.TaskDialog { WindowTitle = found.Title, ContentText = found.Text };
            foreach (var button in found.Buttons)
                dialog.Buttons.Add(new KeyValuePair<int, string>(button.Id, button.Label));
            return dialog;
        }
    }
}
