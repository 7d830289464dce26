// Stand-in for the CAD system: the context menu of a picked object, without a window. The CONTEXTMENU
// command reads the object's handle (it becomes the pickfirst selection), lets each context menu
// extension that plug-ins added for the object's class prepare its items (Popup), lists the enabled
// items with their numbers ("2 Data Extraction > Upgrade ...") and clicks the item whose number or
// text the next line names (an empty line clicks none). A data extraction table also has the host's
// own item "Data Extraction > Edit Data Extraction".
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Windows;

namespace CadHost
{
    internal static class ContextMenu
    {
        internal static bool Run(TextReader input, TextWriter output)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            output.Write("Select object: ");
            string answer = input.ReadLine()?.Trim();
            output.WriteLine(answer ?? "*Cancel*");
            ObjectId id = ((BlockTableRecord)doc.Database.GetObject(doc.Database.CurrentSpaceId))
                .FirstOrDefault(e => long.TryParse(answer, System.Globalization.NumberStyles.HexNumber, null, out long h) && e.Handle.Value == h);
            if (id.IsNull)
            {
                output.WriteLine("*Invalid selection*");
                return false;
            }
            doc.Editor.Implied = new[] { id };
            try
            {
                var items = new List<KeyValuePair<string, MenuItem>>();
                Type type = doc.Database.GetObject(id).GetType();
                foreach (var menu in Application.ObjectContextMenus.Where(m => m.Item1.IsAssignableFrom(type)).Select(m => m.Item2).ToList())
                {
                    menu.OnPopup();
                    Collect(menu.MenuItems, "", items);
                }
                if (Autodesk.AutoCAD.DataExtraction.DxTableWrapper2.IsDxTable(id) && EditDataExtraction() is MenuItem edit)
                    items.Add(new KeyValuePair<string, MenuItem>("Data Extraction > Edit Data Extraction", edit));
                for (int i = 0; i < items.Count; i++)
                    output.WriteLine((i + 1) + " " + items[i].Key);
                output.Write("Item: ");
                string pick = input.ReadLine()?.Trim();
                output.WriteLine(pick ?? "*Cancel*");
                MenuItem item = items.FirstOrDefault(p => (int.TryParse(pick, out int n) && p.Key == items.ElementAtOrDefault(n - 1).Key)
                    || string.Equals(p.Key.Split('>').Last().Trim(), pick, StringComparison.OrdinalIgnoreCase)).Value;
                if (string.IsNullOrEmpty(pick))
                    return true;
                if (item == null)
                {
                    output.WriteLine("No such item: " + pick);
                    return false;
                }
                return Runner.Guard(output, item.PerformClick);
            }
            finally
            {
                doc.Editor.Implied = new ObjectId[0];
            }
        }

        /// <summary>
        /// The host's own item for a data extraction table: its data extraction module hands the edit to the
        /// loaded wizard (Commands.EditDataExtraction, which takes the picked table from the pickfirst set).
        /// Null when no loaded plug-in holds the wizard.
        /// </summary>
        private static MenuItem EditDataExtraction()
        {
            System.Reflection.MethodInfo edit = AppDomain.CurrentDomain.GetAssemblies()
                .Select(a => a.GetType("Autodesk.AutoCAD.DataExtractionWizard.Commands", false)?.GetMethod("EditDataExtraction", Type.EmptyTypes))
                .FirstOrDefault(m => m != null && m.IsStatic);
            if (edit == null)
                return null;
            var item = new MenuItem("Edit Data Extraction");
            item.Click += (s, e) => edit.Invoke(null, null);
            return item;
        }

        /// <summary>The enabled items that do something (those without a submenu), by their path.</summary>
        private static void Collect(MenuItemCollection menuItems, string path, List<KeyValuePair<string, MenuItem>> items)
        {
            foreach (MenuItem item in menuItems.Where(m => m.Enabled))
            {
                if (item.MenuItems.Count > 0)
                    Collect(item.MenuItems, path + item.Text + " > ", items);
                else
                    items.Add(new KeyValuePair<string, MenuItem>(path + item.Text, item));
            }
        }
    }
}
