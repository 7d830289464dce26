/*
 * Carries two failures at once: the primary one as InnerException, and one raised afterwards,
 * while handling it, as NestedException. GetObjectData and the serialization constructor move
 * NestedException under the key "NestedException", and ToString prints both between start and end
 * markers.
 */
using System;
using System.Runtime.Serialization;
using System.Security;

namespace ModuleLoading
{
    [Serializable]
    internal class ModuleLoadExceptionHandlerException : ModuleLoadException
    {
        /// <summary>
        /// {0} is the exception's type, {1} its message, {2} the primary exception and {3} the
        /// nested one; ToString repeats this text inline.
        /// </summary>
        private const string formatString = "\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n";
        public Exception? NestedException
        {
            get; set;
        }

        protected ModuleLoadExceptionHandlerException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
            // Must read the same key GetObjectData writes; a missing key makes GetValue throw.
            NestedException = (Exception)info.GetValue("NestedException", typeof(Exception));
            GC.KeepAlive(this);
        }

        public ModuleLoadExceptionHandlerException(string? message, Exception innerException, Exception? nestedException)
            : base(message, innerException)
        {
            NestedException = nestedException;
        }

        public override string ToString()
        {
            string? exceptionString;
            // A missing inner or nested exception prints as an empty block, so the markers always
            // appear.
            if (InnerException != null)
            {
                exceptionString = InnerException.ToString();
            }
            else
            {
                exceptionString = string.Empty;
            }
            string? nestedExceptionString;
            if (NestedException != null)
            {
                nestedExceptionString = NestedException.ToString();
            }
            else
            {
                nestedExceptionString = string.Empty;
            }

            // A null Message prints as empty text.
            return string.Format("\n{0}: {1}\n--- Start of primary exception ---\n{2}\n--- End of primary exception ---\n\n--- Start of nested exception ---\n{3}\n--- End of nested exception ---\n", new object[] { GetType(), (Message != null) ? Message : string.Empty, exceptionString, nestedExceptionString });
        }

        // And factor in the new information when serializing:
        [SecurityCritical]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            // The base fields are written first, then the nested exception under the key that the
            // serialization constructor reads back.
            base.GetObjectData(info, context);
            info.AddValue("NestedException", NestedException, typeof(Exception));
            GC.KeepAlive(this);
        }
    }
}
