using System;
using System.Runtime.InteropServices;
using Dalrifen.PDFL;
using Xunit;

namespace Dalrifen.PDFL.Tests
{
    public class WrapperTests
    {
        // The native library is not on this machine: the first call into it, here opening a
        // document as part 054 does, fails plainly with the module's name.
        [Fact]
        public void OpeningADocumentWithoutTheNativeLibraryFailsWithDllNotFound()
        {
            Exception e = Record.Exception(() => new Document("/tmp/none.pdf"));
            Assert.NotNull(e);
            while (e.InnerException != null && !(e is DllNotFoundException))
                e = e.InnerException;
            Assert.IsType<DllNotFoundException>(e);
            Assert.Contains("DL210PDFLPINVOKE", e.Message);
        }

        // Strings go to the native library as UTF-32 on Linux, ended by four zero bytes.
        [Fact]
        public void StringMarshalerWritesUtf32WithAFourByteTerminator()
        {
            Type type = typeof(Document).Assembly.GetType("Dalrifen.PDFL.StringMarshaler");
            var marshaler = (ICustomMarshaler)type.GetMethod("GetInstance").Invoke(null, new object[] { "" });
            IntPtr p = marshaler.MarshalManagedToNative("aé");
            try
            {
                byte[] bytes = new byte[12];
                Marshal.Copy(p, bytes, 0, bytes.Length);
                Assert.Equal(new byte[] { 0x61, 0, 0, 0, 0xE9, 0, 0, 0, 0, 0, 0, 0 }, bytes);
            }
            finally
            {
                marshaler.CleanUpNativeData(p);
            }
        }
    }
}
