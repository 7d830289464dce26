// Stand-in for the CAD system: names the native class that an API class wraps.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Class)]
    public sealed class WrapperAttribute : Attribute
    {
        public WrapperAttribute(string nativeClass)
        {
            NativeClass = nativeClass;
        }

        public string NativeClass { get; }
    }
}
