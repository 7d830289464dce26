using System;
using System.Runtime.InteropServices;
using System.Text;

/// <summary>
/// Custom marshaler between managed strings and null-terminated native text: UTF-16 on Windows,
/// UTF-32 on Linux and macOS.
/// </summary>
internal class StringMarshaler : ICustomMarshaler {
    private static StringMarshaler static_instance;
     bool ManagedToNativeOwned = false;

    public IntPtr MarshalManagedToNative(Object managedObj) {
        if (managedObj == null) {
            return IntPtr.Zero;
        }
        if (!(managedObj is String))
            throw new MarshalDirectiveException("StringMarshaler must be used on a string.");

        Byte [] bytes = null;
        Int32 nullTermination = 2;  // sizeof (WCHAR)

        if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows)) {
            bytes = System.Text.Encoding.Unicode.GetBytes((String)managedObj);
            nullTermination = 2;    // sizeof (WCHAR)
        }
        else if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux) || RuntimeInformation.IsOSPlatform(OSPlatform.OSX)) {
            bytes = System.Text.Encoding.UTF32.GetBytes((String)managedObj);
            nullTermination = 4;    // sizeof (char32_t)
        }
        // The buffer holds the encoded text plus the terminator, e.g. "abc" on Linux is 12 bytes
        // of text plus 4 zero bytes, so 16.
        IntPtr someHGlobal = Marshal.AllocHGlobal(bytes.Length + nullTermination);
        Marshal.Copy(bytes, 0, someHGlobal, bytes.Length);

        // Two nulls for WCHAR (16-bit), four for UTF-32.
        for (Int32 i = 0; i < nullTermination; i++) {
            Marshal.WriteByte(someHGlobal + bytes.Length + i, 0);
        }

        ManagedToNativeOwned = true;
        return someHGlobal;
    }

    public unsafe Object MarshalNativeToManaged(IntPtr pNativeData) {
        Byte* cursor = (Byte*) pNativeData;
        Int32 nullTermination = 2;  // sizeof (WCHAR)
        Encoding encoding = null;
        if (RuntimeInformation.IsOSPlatform(OSPlatform.Windows)) {
            nullTermination = 2;
            encoding = Encoding.Unicode;
            // The whole code unit must be zero; a single zero byte is normal inside UTF-16 text
            // such as "A" (0x41 0x00).
            while (cursor[0] != 0 || cursor[1] != 0)
                cursor += nullTermination;
        }
        else if (RuntimeInformation.IsOSPlatform(OSPlatform.Linux) || RuntimeInformation.IsOSPlatform(OSPlatform.OSX)) {
            nullTermination = 4;    // sizeof (char32_t)
            encoding = Encoding.UTF32;
            while (cursor[0] != 0 || cursor[1] != 0 || cursor[2] != 0 || cursor[3] != 0)
                cursor += nullTermination;
        }
        // Byte count up to but not including the terminator, e.g. a cursor stopped 8 bytes in on
        // Windows gives 8 bytes, four UTF-16 units.
        Int32 nativeDataSize = (Int32) ((cursor - (Byte*) pNativeData) / (sizeof (Byte)));
        Byte[] bytes = new Byte[nativeDataSize];
        Marshal.Copy(pNativeData, bytes, 0, nativeDataSize);
        return encoding.GetString(bytes);
    }

    public void CleanUpNativeData(IntPtr pNativeData) {
        // Memory is freed only when MarshalManagedToNative allocated it; native buffers read by
        // MarshalNativeToManaged are left to their owner.
        if (ManagedToNativeOwned) {
            Marshal.FreeHGlobal(pNativeData);
            ManagedToNativeOwned = false;
        }
    }
    public void CleanUpManagedData(Object managedObj) {
    }
    public Int32 GetNativeDataSize() {
        // -1 marks the string as having no fixed native size.
        return -1;
    }

    public static ICustomMarshaler GetInstance(String cookie) {
        if (static_instance == null) {
            return static_instance = new StringMarshaler();
        }
        return static_instance;
    }
}
