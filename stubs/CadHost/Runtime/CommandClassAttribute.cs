// Stand-in for the CAD system: names the class of an assembly's commands. The runner looks at every
// class, so it has no use for it.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = true)]
    public sealed class CommandClassAttribute : Attribute
    {
        public CommandClassAttribute(Type type)
        {
        }
    }
}
