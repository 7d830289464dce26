// Stand-in for the CAD system: marks a plug-in method as a command; the runner finds it by GlobalName.
using System;

namespace Autodesk.AutoCAD.Runtime
{
    [AttributeUsage(AttributeTargets.Method, AllowMultiple = true)]
    public sealed class CommandMethodAttribute : Attribute
    {
        /// <summary>The group and the localized name are the host's business; the stand-in has no use for them.</summary>
        public CommandMethodAttribute(string groupName, string globalName, string localizedNameId, CommandFlags flags)
        {
            GlobalName = globalName;
            Flags = flags;
        }

        /// <summary>Without a localized name.</summary>
        public CommandMethodAttribute(string groupName, string globalName, CommandFlags flags)
            : this(groupName, globalName, null, flags)
        {
        }

        /// <summary>With a help topic, which the stand-in has no use for.</summary>
        public CommandMethodAttribute(string groupName, string globalName, string localizedNameId, CommandFlags flags, string helpTopic)
            : this(groupName, globalName, localizedNameId, flags)
        {
        }

        /// <summary>With a context menu type and a help file and topic, which the stand-in has no use for.</summary>
        public CommandMethodAttribute(string groupName, string globalName, string localizedNameId, CommandFlags flags, Type contextMenuExtensionType, string helpFileName, string helpTopic)
            : this(groupName, globalName, localizedNameId, flags)
        {
        }

        public string GlobalName { get; }

        public CommandFlags Flags { get; }
    }
}
