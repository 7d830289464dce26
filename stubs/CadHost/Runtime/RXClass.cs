// Stand-in for the CAD system: a runtime class: an API type by its native class name (AcDb + the type's name), the managed
// type that it describes and the application that defines it.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Runtime
{
    public sealed class RXClass
    {
        private static readonly Dictionary<string, RXClass> classes = new Dictionary<string, RXClass>();

        private RXClass(string name, string appName, RXClass parent)
        {
            Name = name;
            AppName = appName;
            MyParent = parent;
        }

        public string Name { get; }

        public string AppName { get; }

        public RXClass MyParent { get; }

        /// <summary>The managed type of an API class (none for a custom class that comes by name).</summary>
        internal Type Type { get; private set; }

        /// <summary>The class of an API type (its parents up to RXObject); a custom class of a proxy object comes by name.</summary>
        internal static RXClass For(Type type)
        {
            if (type == null || type == typeof(object) || type == typeof(DisposableWrapper))
                return null;
            var wrapper = (WrapperAttribute)Attribute.GetCustomAttribute(type, typeof(WrapperAttribute), false);
            string name = wrapper?.NativeClass ?? (type.Name == "RXObject" ? "AcRxObject" : "AcDb" + type.Name);
            RXClass c = Named(name, "", For(type.BaseType));
            if (c.Type == null)
                c.Type = type;
            return c;
        }

        internal static RXClass Named(string name, string appName, RXClass parent)
        {
            lock (classes)
            {
                if (!classes.TryGetValue(name, out RXClass c))
                    classes[name] = c = new RXClass(name, appName, parent);
                return c;
            }
        }

        public bool IsDerivedFrom(RXClass other)
        {
            for (RXClass c = this; c != null; c = c.MyParent)
                if (c == other)
                    return true;
            return false;
        }

        public override string ToString() => Name;
    }
}
