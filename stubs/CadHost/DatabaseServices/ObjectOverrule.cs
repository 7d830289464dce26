// Stand-in for the CAD system: an overrule of what objects do (their erasure).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class ObjectOverrule : Overrule
    {
        /// <summary>Erases the object (an overrule that refuses throws).</summary>
        public virtual void Erase(DBObject dbObject, bool erasing)
        {
            dbObject.EraseCore(erasing);
        }
    }
}
