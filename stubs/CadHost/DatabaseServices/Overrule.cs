// Stand-in for the CAD system: the switch for all overrules and their registration by class.
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Overrule
    {
        private static readonly List<(RXClass Class, Overrule Overrule)> registered = new List<(RXClass, Overrule)>();

        public static bool Overruling { get; set; }

        public static void AddOverrule(RXClass targetClass, Overrule overrule, bool addAtHead)
        {
            if (addAtHead)
                registered.Insert(0, (targetClass, overrule));
            else
                registered.Add((targetClass, overrule));
        }

        public static void RemoveOverrule(RXClass targetClass, Overrule overrule) => registered.Remove((targetClass, overrule));

        /// <summary>The overrules of the object's class, when overruling is on.</summary>
        internal static IEnumerable<T> For<T>(DBObject obj) where T : Overrule
        {
            if (!Overruling)
                yield break;
            foreach (var r in registered.ToArray())
                if (r.Overrule is T t && obj.GetRXClass().IsDerivedFrom(r.Class))
                    yield return t;
        }
    }
}
