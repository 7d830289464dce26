using System;

namespace Dalrifen.PDFL
{
    /// <summary>
    /// Flags to specify how a PDF file will be saved to disk.
    /// </summary>
    [Flags]
    public enum SaveFlags
    {
        /// <summary>
        /// Saves the PDF file as an incremental save, which appends to the end of the file.
        /// </summary>
        Incremental = 0,

        /// <summary>
        /// Saves the PDF file as a full save, which writes out the whole PDF.
        /// </summary>
        Full = 1,

        /// <summary>
        /// Saves the original PDF file as a copy.
        /// </summary>
        Copy = 2,

        /// <summary>
        /// Saves the PDF file in linearized form with first page rearranged to occur immediately after the header.
        /// </summary>
        Linearized = 4,

        /// <summary>
        /// Garbage collects the PDF file prior to saving.
        /// </summary>
        CollectGarbage = 32,

        /// <summary>
        /// Indicates that the PDF's ModDate attribute in the document information dictionary should not be updated.
        /// </summary>
        KeepModDate = 128,

        /// <summary>
        /// Closes the file after saving.
        /// </summary>
        CloseAfterSave = 16384,

        /// <summary>
        /// Removes the Metadata Packet Header start and end when saving a PDF file.
        /// </summary>
        XMPPacketReadOnlyNoPadding = 32768,

        /// <summary>
        /// Does not compress uncompressed streams.
        /// </summary>
        Uncompressed = 65536,

        /// <summary>
        /// Compresses uncompressed streams.
        /// </summary>
        Compressed = 131072,

        /// <summary>
        /// Compresses structure only, like cross-reference streams, metadata and outlines.
        /// </summary>
        CompressStructureOnly = 262144,

        /// <summary>
        /// Removes unnecessary ASCII filters.
        /// </summary>
        RemoveASCIIFilters = 524288,

        /// <summary>
        /// Adds a Flate filter.
        /// </summary>
        AddFlate = 1048576,

        /// <summary>
        /// Adds a Brotli filter.
        /// </summary>
        AddBrotli = 8192,

        /// <summary>
        /// Replaces the LZW filter with a Flate filter.
        /// </summary>
        ReplaceLZW = 2097152,

        /// <summary>
        /// Optimizes the PDF by unifying duplicate XObjects.
        /// </summary>
        OptimizeXObjects = 4194304,

        /// <summary>
        /// Optimizes the PDF by removing duplicate content streams.
        /// </summary>
        OptimizeContentStreams = 8388608,

        /// <summary>
        /// Optimizes the PDF by removing duplicate fonts.
        /// </summary>
        OptimizeFonts = 16777216,

        /// <summary>
        /// Optimizes the PDF by removing duplicate JBIG2 dictionaries from JBIG2 images that are explicitly marked as JBIG2 images.
        /// </summary>
        OptimizeMarkedJBIG2Dictionaries = 33554432,

        /// <summary>
        /// Downgrades 8-bit ASCII characters to 7-bit ASCII and escapes 8-bit characters that do not have a 7-bit equivalent.
        /// </summary>
        Ensure7bitASCII = 67108864,

        /// <summary>
        /// Saves the PDF as an automatic save.
        /// </summary>
        AutoSave = 134217728,

        /// <summary>
        /// Prevents subset fonts from having ToUnicode CMaps and Widths entries created.
        /// </summary>
        DoNotCreateToUnicodeWidths = 512,

        /// <summary>
        /// If the PDF being saved has catalog metadata, it is used as the starting point for any newly generated content. No new additions or changes are made to the original metadata, only those changes that reflect the changes to the PDFL objects are made.
        /// </summary>
        SaveOriginalMetadata = 1 << 30,

        /// <summary>
        /// Has the same value as DoNotCreateToUnicodeWidths.
        /// </summary>
        SaveLinearizedNoOptimizeFonts = DoNotCreateToUnicodeWidths
    }
}
