// Stand-in for the CAD system: a section of the user's profile, with properties and subsections.
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public interface IConfigurationSection : IDisposable
    {
        bool ContainsSubsection(string name);

        IConfigurationSection CreateSubsection(string name);

        IConfigurationSection OpenSubsection(string name);

        /// <summary>The stored value in the type of the default, or the default when there is none.</summary>
        object ReadProperty(string name, object defaultValue);

        void WriteProperty(string name, object value);

        /// <summary>Whether the section holds the property; Delete removes it.</summary>
        bool Contains(string name);
        void Delete(string name);
    }
}
