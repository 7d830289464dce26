/*
 * Reaches the library's internal string marshaler through reflection on the assembly that holds
 * Document. It marshals a two-character string, compares the first native bytes with the expected
 * ones, and frees the native block.
 */
using System;
using System.Runtime.InteropServices;
using Dalrifen.PDFL;
using Xunit;

namespace Dalrifen.PDFL.Tests
{
    public class WrapperTests
    {
        // Strings go to the native library as UTF-32 on Linux, ended by four zero bytes.
        [Fact]
        public void StringMarshalerWritesUtf32WithAFourByteTerminator()
        {
            Type type = typeof(Document).Assembly.GetType("Dalrifen.PDFL.StringMarshaler");
            var marshaler = (ICustomMarshaler)type.GetMethod("GetInstance").Invoke(null, new object[] { "" });
            IntPtr p = marshaler.MarshalManagedToNative("aé");
            try
            {
                // Twelve bytes cover two four-byte characters and the four-byte terminator.
                byte[] bytes = new byte[12];
                Marshal.Copy(p, bytes, 0, bytes.Length);
                Assert.Equal(new byte[] { 0x61, 0, 0, 0, 0xE9, 0, 0, 0, 0, 0, 0, 0 }, bytes);
            }
            finally
            {
                // Runs in finally so the native block is released even when the comparison fails.
                marshaler.CleanUpNativeData(p);
            }
        }
    }
}
