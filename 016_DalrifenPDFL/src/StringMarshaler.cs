/*
 * Marshals strings between .NET and native code as wide characters: UTF-16 with a 2-byte
 * terminator on Windows, and UTF-32 with a 4-byte terminator on Linux and macOS. Outgoing strings
 * go into AllocHGlobal buffers, which are recorded in a per-thread instance and freed in
 * CleanUpNativeData. Incoming strings are scanned for their terminator and decoded, and the native
 * buffer is then released through SWIGFreeMallocdData_PDFL.
 */
namespace Dalrifen.PDFL {

  internal class StringMarshaler : System.Runtime.InteropServices.ICustomMarshaler {
    /// <summary>
    /// One instance per thread, created lazily; all bookkeeping goes through this field instead of
    /// through this.
    /// </summary>
    [System.ThreadStatic]
    static StringMarshaler static_instance = null;
    private bool ManagedToNativeOwned = false;
    /// <summary>
    /// Buffers this thread has allocated and not yet freed; CleanUpNativeData frees only pointers
    /// listed here.
    /// </summary>
    private System.Collections.Generic.HashSet<System.IntPtr> ownedBuffers = new System.Collections.Generic.HashSet<System.IntPtr>();

    public System.IntPtr MarshalManagedToNative(object managedObj)
    {
      if (static_instance == null)
      {
        static_instance = (StringMarshaler)StringMarshaler.GetInstance(string.Empty);
      }

      if (managedObj == null)
      {
        return System.IntPtr.Zero;
      }

      if (!(managedObj is string))
      {
        throw new System.Runtime.InteropServices.MarshalDirectiveException("StringMarshaler must be used on a string.");
      }

      byte[] strbytes = null;
      // The terminator is as wide as one code unit. For "ab" the buffer is 4 + 2 = 6 bytes on
      // Windows, and 8 + 4 = 12 bytes on Linux or macOS.
      int NULL_SIZE = 2;
      if (System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows))
      {
        strbytes = System.Text.Encoding.Unicode.GetBytes((string)managedObj);
        NULL_SIZE = 2;
      }
      else if (System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Linux) ||
               System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.OSX))
      {
        strbytes = System.Text.Encoding.UTF32.GetBytes((string)managedObj);
        NULL_SIZE = 4;
      }

      System.IntPtr mem = System.Runtime.InteropServices.Marshal.AllocHGlobal(strbytes.Length + NULL_SIZE);
      System.Runtime.InteropServices.Marshal.Copy(strbytes, 0, mem, strbytes.Length);

      for (int i = 0; i < NULL_SIZE; ++i)
      {
        System.Runtime.InteropServices.Marshal.WriteByte(mem + strbytes.Length + i, 0);
      }

      // Recorded on the thread's instance so that CleanUpNativeData on the same thread can find
      // and free the buffer.
      static_instance.ManagedToNativeOwned = true;
      static_instance.ownedBuffers.Add(mem);

      return mem;
    }

    // NOTE: the Alloc'ed Memory is deleted by the SWIG PINVOKE
    unsafe public object MarshalNativeToManaged(System.IntPtr pNativeData)
    {
      // Steps one code unit at a time until every byte of a unit is zero. For UTF-16 "ab", stored
      // as bytes 61 00 62 00 00 00, the scan stops at offset 4.
      byte * sp = (byte *)pNativeData;
      int size = 2;
      System.Text.Encoding enc = null;
      if (System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Windows)) {
        size = 2;
        enc = System.Text.Encoding.Unicode;

        sp = (byte *)pNativeData;

        while (! (*sp == 0 && *(sp + 1) == 0)) {
          sp = sp + size;
        }
      }
      else if (System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.Linux) ||
               System.Runtime.InteropServices.RuntimeInformation.IsOSPlatform(System.Runtime.InteropServices.OSPlatform.OSX)) {
        size = 4;
        enc = System.Text.Encoding.UTF32;
        sp = (byte *)pNativeData;

        while (! (*sp == 0 && *(sp + 1) == 0 && *(sp + 2) == 0 && *(sp + 3) == 0)) {
          sp = sp + size;
        }
      }

      // Byte count up to but not including the terminator; in the example len is 4, which decodes
      // back to "ab".
      int len = (int)(((long)sp - (long)pNativeData) / (long)sizeof(byte));

      byte[] strbytes  = new byte[len];
      System.Runtime.InteropServices.Marshal.Copy(pNativeData, strbytes, 0, len);
      string nString = enc.GetString(strbytes);
      // The native buffer is freed after copying, so the pointer must not be used again once this
      // returns.
      PDFLPINVOKE.SWIGFreeMallocdData_PDFL(pNativeData);

      return nString;
    }

    public void CleanUpNativeData(System.IntPtr pNativeData)
    {
      // Remove fails for pointers this thread did not allocate, such as buffers that came from
      // native code, so those are left alone. After a free, the flag is recomputed from the
      // buffers that remain.
      if (static_instance != null && static_instance.ManagedToNativeOwned && static_instance.ownedBuffers.Remove(pNativeData))
      {
        System.Runtime.InteropServices.Marshal.FreeHGlobal(pNativeData);
        static_instance.ManagedToNativeOwned = static_instance.ownedBuffers.Count > 0;
      }
    }

    public void CleanUpManagedData(object managedObj)
    {
    }

    public int GetNativeDataSize()
    {
      // -1 tells the runtime there is no fixed native size.
      return -1;
    }

    /// <summary>
    /// The cookie is ignored; every call on a thread returns that thread's single instance.
    /// </summary>
    public static System.Runtime.InteropServices.ICustomMarshaler GetInstance(string cookie)
    {
      if (static_instance == null)
      {
        return static_instance = new StringMarshaler();
      }

      return static_instance;
    }


  }

}
