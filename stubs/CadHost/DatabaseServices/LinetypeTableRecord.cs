// Stand-in for the CAD system: a linetype (its name and description; its pattern is not kept: lines are drawn solid).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LinetypeTableRecord : SymbolTableRecord
    {
        public string AsciiDescription { get; set; } = "";
    }
}
