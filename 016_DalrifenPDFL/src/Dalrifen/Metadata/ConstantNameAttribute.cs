/*
 * Attribute that stores one string, passed to its constructor, in the public Name field.
 */
using System;

namespace Dalrifen.Metadata
{
    public class ConstantNameAttribute : Attribute
    {
        public string Name;
        public ConstantNameAttribute(string name)
        {
            Name = name;
        }
    }
}
