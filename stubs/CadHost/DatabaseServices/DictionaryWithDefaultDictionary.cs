// Stand-in for the CAD system: a dictionary with a default entry (the plot style names).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DictionaryWithDefaultDictionary : DBDictionary
    {
        public ObjectId DefaultId { get; set; }
    }
}
