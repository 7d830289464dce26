// Stand-in for the CAD system: marks a plug-in method as a LISP function; the runner calls it as (name args...).
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class LispFunctionAttribute : Attribute
    {
        public LispFunctionAttribute(string globalName)
        {
            GlobalName = globalName;
        }

        /// <summary>The localized name and the help topic are the host's business.</summary>
        public LispFunctionAttribute(string globalName, string localizedNameId, string helpTopic = null)
            : this(globalName)
        {
        }

        public string GlobalName { get; }
    
        public LispFunctionAttribute(string globalName, string localizedNameId)
            : this(globalName)
        {
            LocalizedNameId = localizedNameId;
        }

        public string LocalizedNameId { get; }
}
}
