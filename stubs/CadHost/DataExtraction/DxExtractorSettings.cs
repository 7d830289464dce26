// Stand-in for the CAD system: the settings of a drawing data extractor: the drawings it reads, what
// it takes from them, and the columns (a type's property) selected for extraction.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxExtractorSettings
    {
        internal DxExtractorSettings()
        {
        }

        public IDxFileList DrawingList { get; set; } = new DxFileList();

        public ExtractFlags ExtractFlags { get; set; }

        /// <summary>When not empty, a scan looks at these objects of model space only.</summary>
        public List<Handle> SelectedObjects { get; set; } = new List<Handle>();

        /// <summary>The preview image of each block by name; the stand-in's drawings have none.</summary>
        public Dictionary<string, System.Drawing.Bitmap> BlockToImageMap { get; } = new Dictionary<string, System.Drawing.Bitmap>();

        /// <summary>The selected columns: a type's global name and one of its properties' global name.</summary>
        internal List<KeyValuePair<string, string>> Columns { get; } = new List<KeyValuePair<string, string>>();

        /// <summary>Selects, as the columns, the named properties of the named types among those found.</summary>
        public void SetSelectedTypesAndProperties(List<IDxTypeDescriptor> types, List<string> typeNames, List<string> propertyNames)
        {
            Columns.Clear();
            foreach (IDxTypeDescriptor type in (types ?? new List<IDxTypeDescriptor>()).Where(t => typeNames.Contains(t.GlobalName)))
                foreach (IDxPropertyDescriptor property in type.Properties.Where(p => propertyNames.Contains(p.GlobalName)))
                    Columns.Add(new KeyValuePair<string, string>(type.GlobalName, property.GlobalName));
        }
    }
}
