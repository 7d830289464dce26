// Stand-in for the CAD system: a source id and the id of its clone.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct IdPair
    {
        public IdPair(ObjectId key, ObjectId value, bool isCloned)
        {
            Key = key;
            Value = value;
            IsCloned = isCloned;
        }

        public ObjectId Key { get; }

        public ObjectId Value { get; }

        public bool IsCloned { get; }
    }
}
