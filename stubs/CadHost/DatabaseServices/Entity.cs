// Stand-in for the CAD system: a drawing object that belongs to a block (a space or a block
// definition). There is no screen: highlighting is written to the command line.
using System.Linq;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Entity : DBObject
    {
        /// <summary>The block table record that holds the entity.</summary>
        internal ObjectId OwnerId { get; set; }

        public Color Color { get; set; }

        public string Layer { get; set; } = "0";

        public void Highlight()
        {
            Show(ObjectId.Handle.ToString());
        }

        /// <summary>Highlights the entity at the end of the path, seen through the block references before it.</summary>
        public void Highlight(FullSubentityPath subId, bool highlightAll)
        {
            Show(string.Join(">", subId.GetObjectIds().Select(id => id.Handle.ToString())));
        }

        private static void Show(string what)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n[highlighted " + what + "]");
        }
    }
}
