/*
 * Converts between .NET strings and zero-terminated UTF-8 buffers for native calls.
 * Managed-to-native allocates an HGlobal buffer and sets an ownership flag on the thread's shared
 * instance. CleanUpNativeData frees a buffer only while that flag is set, then clears it.
 * Native-to-managed decodes the returned bytes and releases them through the native free routine.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Dalrifen.PDFL
{
    internal class Utf8StringMarshaler : ICustomMarshaler
    {
        /// <summary>
        /// There is one instance per thread, so the ownership flag is tracked per thread.
        /// </summary>
        [ThreadStatic]
        private static Utf8StringMarshaler static_instance;

        private bool ManagedToNativeOwned = false;

        public IntPtr MarshalManagedToNative(object managedObj)
        {
            if (static_instance == null) {
                static_instance = (Utf8StringMarshaler)GetInstance(String.Empty);
            }
            if (managedObj == null) {
                return IntPtr.Zero;
            }

            if (!(managedObj is string)) {
                throw new MarshalDirectiveException("Utf8StringMarshaler must be used on a string.");
            }

            byte[] strbuf = Encoding.UTF8.GetBytes((string)managedObj);
            // Allocates one extra byte for the terminator; "é" encodes to 2 bytes, so 3 are
            // allocated.
            IntPtr buffer = Marshal.AllocHGlobal(strbuf.Length + 1);
            Marshal.Copy(strbuf, 0, buffer, strbuf.Length);
            Marshal.WriteByte(buffer + strbuf.Length, 0);
            static_instance.ManagedToNativeOwned = true;
            return buffer;
        }

        public object MarshalNativeToManaged(IntPtr pNativeData)
        {
            if (pNativeData == IntPtr.Zero) {
                return null;
            }

            int size = 0;
            // Counts bytes before the first zero, so the input must be zero-terminated.
            while (Marshal.ReadByte(pNativeData, size) != 0) {
                size++;
            }

            byte[] strbuf = new byte[size];
            Marshal.Copy(pNativeData, strbuf, 0, size);

            string value = System.Text.Encoding.UTF8.GetString(strbuf);
            // Frees the native string after copying it, so the pointer must not be used again.
            PDFLPINVOKE.SWIGFreeMallocdData_PDFL(pNativeData);

            return value;
       }

        public void CleanUpNativeData(IntPtr pNativeData)
        {
            if (static_instance != null && static_instance.ManagedToNativeOwned && pNativeData != IntPtr.Zero) {
                Marshal.FreeHGlobal(pNativeData);
                static_instance.ManagedToNativeOwned = false;
            }
        }

        public void CleanUpManagedData(object managedObj)
        {
        }

        public int GetNativeDataSize()
        {
            // -1 marks the data as variable-sized.
            return -1;
        }

        public static ICustomMarshaler GetInstance(string cookie)
        {
            if (static_instance == null) {
                static_instance = new Utf8StringMarshaler();
            }
            return static_instance;
        }
    }
}
