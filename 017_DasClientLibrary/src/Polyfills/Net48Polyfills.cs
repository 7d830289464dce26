// What net48 lacks and newer .NET has built in: the interop members that NativeHost uses, and ConcurrentQueue.Clear.
using System.Collections.Concurrent;
using System.Runtime.InteropServices;
using System.Text;

namespace System.Runtime.InteropServices
{
    /// <summary>Marks a method that native code calls through a function pointer; it has no effect on net48.</summary>
    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    internal sealed class UnmanagedCallersOnlyAttribute : Attribute
    {
    }
}

namespace DasClientLibrary
{
    internal static class MarshalUtf8
    {
        extension(Marshal)
        {
            /// <summary>Reads a NUL-terminated UTF-8 string; null for a null pointer.</summary>
            public static string PtrToStringUTF8(IntPtr ptr)
            {
                if (ptr == IntPtr.Zero)
                    return null;
                int length = 0;
                while (Marshal.ReadByte(ptr, length) != 0)
                    length++;
                var bytes = new byte[length];
                Marshal.Copy(ptr, bytes, 0, length);
                return Encoding.UTF8.GetString(bytes);
            }

            /// <summary>Copies a string as NUL-terminated UTF-8 into memory that FreeCoTaskMem frees.</summary>
            public static IntPtr StringToCoTaskMemUTF8(string s)
            {
                if (s == null)
                    return IntPtr.Zero;
                byte[] bytes = Encoding.UTF8.GetBytes(s + "\0");
                IntPtr ptr = Marshal.AllocCoTaskMem(bytes.Length);
                Marshal.Copy(bytes, 0, ptr, bytes.Length);
                return ptr;
            }
        }
    }

    internal static class ConcurrentQueueClear
    {
        /// <summary>Takes every item out of the queue.</summary>
        public static void Clear<T>(this ConcurrentQueue<T> queue)
        {
            while (queue.TryDequeue(out _))
            {
            }
        }
    }
}
