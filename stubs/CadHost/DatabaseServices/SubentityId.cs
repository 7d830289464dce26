// Stand-in for the CAD system: a part (face, edge) of an entity; the stand-in only has whole entities.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct SubentityId
    {
        /// <summary>The position of the part in the entity.</summary>
        public System.IntPtr IndexPtr { get; }
    }
}
