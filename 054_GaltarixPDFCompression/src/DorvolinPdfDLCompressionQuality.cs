/*
 * COM-visible quality levels for the Dalrifen compression step, from Auto (0) through Lossless
 * (6).
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PDFCompression
{
    [ComVisible(true)]
    [Guid("C01D3919-8601-450B-AFDA-72BF79416ADC")]
    public enum DorvolinPdfDLCompressionQuality
    {
        Auto = 0,
        Minimum = 1,
        Low = 2,
        Medium = 3,
        High = 4,
        Maximum = 5,
        Lossless = 6
    }   
}
