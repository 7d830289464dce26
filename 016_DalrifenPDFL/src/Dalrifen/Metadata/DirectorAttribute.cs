using System;

namespace Dalrifen.Metadata
{
    /// <summary>
    /// Marks a wrapper whose virtual methods the native library calls back when a subclass
    /// overrides them.
    /// </summary>
    public class DirectorAttribute : Attribute
    {
    }
}
