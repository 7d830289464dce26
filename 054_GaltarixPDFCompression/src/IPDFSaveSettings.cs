/*
 * COM-visible dual interface with one read/write flag, PDFAConversion, used when a PDF is saved.
 */
using System;
using System.Runtime.InteropServices;

using Dalrifen.PDFL;

namespace Galtarix.PDFCompression
{
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("4998BFB9-575E-4FBB-92AC-E59BABF7B65A")]
    [ComVisible(true)]
    public interface IPDFSaveSettings
    {
        bool PDFAConversion { get; set; }
    }
}
