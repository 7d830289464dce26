using System;

namespace Dalrifen.Metadata
{
    /// <summary>
    /// Marks a method that the native library calls back.
    /// </summary>
    public class CallbackAttribute : Attribute
    {
    }
}
