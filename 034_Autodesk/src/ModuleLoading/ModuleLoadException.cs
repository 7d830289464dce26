/*
 * Exception for a failure while loading the native module. Its constructors only forward a
 * message, an inner exception or serialized data to Exception, and Nested is a fixed message for
 * an exception raised after that primary failure.
 */
using System;
using System.Runtime.Serialization;
using System.Security;

namespace ModuleLoading
{
    [Serializable]
    internal class ModuleLoadException : Exception
    {
        public const string Nested = "A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n";

        protected ModuleLoadException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        public ModuleLoadException(string? message, Exception innerException)
            : base(message, innerException)
        {
        }

        public ModuleLoadException(string? message)
            : base(message)
        {
        }
    }
}
