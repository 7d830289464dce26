// Stand-in for the CAD system: marks a plug-in method as a callback that its web pages' JavaScript calls
// by name with a JSON argument; the runner calls it as "js:name JSON".
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class JavaScriptCallbackAttribute : Attribute
    {
        public JavaScriptCallbackAttribute(string name)
        {
            Name = name;
        }

        public string Name { get; }
    }
}
