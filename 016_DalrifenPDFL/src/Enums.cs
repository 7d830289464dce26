namespace Dalrifen.PDFL {

    /// <summary>Document printing stage used in PTProgress.</summary>
    public enum PrintProgressStage {

        /// <summary>PrintProg_CompilingDocumentResources</summary>
        PrintProg_CompilingDocumentResources = 1,

        /// <summary>PrintProg_CompilingPageResources</summary>
        PrintProg_CompilingPageResources,

        /// <summary>PrintProg_StreamingDocumentFont</summary>
        PrintProg_StreamingDocumentFont,

        /// <summary>PrintProg_StreamingDocumentResource</summary>
        PrintProg_StreamingDocumentResource,

        /// <summary>PrintProg_StreamingPageFont</summary>
        PrintProg_StreamingPageFont,

        /// <summary>PrintProg_StreamingPageResource</summary>
        PrintProg_StreamingPageResource,

        /// <summary>PrintProg_StreamingPageContent</summary>
        PrintProg_StreamingPageContent,

        /// <summary>PrintProg_StreamingPageEpilogue</summary>
        PrintProg_StreamingPageEpilogue,

        /// <summary>PrintProg_StreamingDocumentEpilogue</summary>
        PrintProg_StreamingDocumentEpilogue,

        /// <summary>PrintProg_StreamingDocumentProcset</summary>
        PrintProg_StreamingDocumentProcset,

        /// <summary>PrintProg_StreamingPageSeparation</summary>
        PrintProg_StreamingPageSeparation,

        /// <summary>PrintProg_StreamingPageImage</summary>
        PrintProg_StreamingPageImage,

        /// <summary>PrintProg_StreamingPageImageOPI</summary>
        PrintProg_StreamingPageImageOPI,

        /// <summary>PrintProg_StreamingPageCSA</summary>
        PrintProg_StreamingPageCSA,

        /// <summary>PrintProg_StreamingPageCRD</summary>
        PrintProg_StreamingPageCRD,

        /// <summary>PrintProg_StreamingPageGradient</summary>
        PrintProg_StreamingPageGradient,

        /// <summary>PrintProg_OnHostTrapBeginPage</summary>
        PrintProg_OnHostTrapBeginPage,

        /// <summary>PrintProg_SetOnHostTrapProgressPercent</summary>
        PrintProg_SetOnHostTrapProgressPercent,

        /// <summary>PrintProg_StreamingPageImageProgressPercent</summary>
        PrintProg_StreamingPageImageProgressPercent,

        /// <summary>PrintProg_BeginStreamingTraps</summary>
        PrintProg_BeginStreamingTraps,

        /// <summary>PrintProg_SetStreamingTrapPercent</summary>
        PrintProg_SetStreamingTrapPercent,

        /// <summary>PrintFlat_EnterInFlattener</summary>
        PrintFlat_EnterInFlattener = 100,

        /// <summary>PrintFlat_FindObjectsInvolvedInTransparency</summary>
        PrintFlat_FindObjectsInvolvedInTransparency,

        /// <summary>PrintFlat_TextHeuristics</summary>
        PrintFlat_TextHeuristics,

        /// <summary>PrintFlat_IdentifyingComplexityRegion</summary>
        PrintFlat_IdentifyingComplexityRegion,

        /// <summary>PrintFlat_ComputingComplexityRegionClippath</summary>
        PrintFlat_ComputingComplexityRegionClippath,

        /// <summary>PrintFlat_EnterInPlanarMap</summary>
        PrintFlat_EnterInPlanarMap,

        /// <summary>PrintFlat_FlattenAtomicRegions</summary>
        PrintFlat_FlattenAtomicRegions,

        /// <summary>PrintFlat_RasterizingComplexityRegion</summary>
        PrintFlat_RasterizingComplexityRegion,

        /// <summary>PrintPage</summary>
        PrintPage = 200,
    }

    /// <summary>Enum used as input to PrintPSOrPDF that specifies what part of the file to print.</summary>
    public enum PrintWhat
    {
        /// <summary>Print the document.</summary>
        Document = 0,

        /// <summary>Print the document and comments.</summary>
        DocumentAndComments = 1,

        /// <summary>Print the document and stamps.</summary>
        DocumentAndStamps = 2,

        /// <summary>Print the form fields only.</summary>
        FormFieldsOnly = 3,
    }

    /// <summary>Enum used as input to PrintPSOrPDF for specifying what annotations should be printed.</summary>
    [System.Flags]
    public enum PrintWhatAnnotFlags
    {
        /// <summary>Ignore all annotations. Do not print any.</summary>
        NoExtras = 0x0001,

        /// <summary>Print trap annotations.</summary>
        TrapAnnots = 0x0002,

        /// <summary>Attempt to create and print printer marks. This only works when printing to a PDF file and prepress is enabled.</summary>
        PrinterMarks = 0x0004,
    }

    /// <summary>
    /// Levels of the QR code error correction standard, from least to most redundancy. Low recovers
    /// roughly 7% of damaged codewords, Medium 15%, Quartile 25% and High 30%, at the cost of a
    /// larger symbol for the same data.
    /// </summary>
    public enum QRErrorCorrectionLevel
	{
		/// <summary>
		/// Zero is the default of the type, so an unset level means the least redundancy.
		/// </summary>
		Low = 0,
		Medium = 1,
		Quartile = 2,
		High = 3,
	}

    /// <summary>Stages in PTProgressProc callback</summary>
    public enum RenderProgressStage {

        /// <summary>RenderProg_Unknown.</summary>
        RenderProg_Unknown = 0,

        /// <summary>RenderProg_Stage1.</summary>
        RenderProg_Stage1,

        /// <summary>RenderProg_Stage2.</summary>
        RenderProg_Stage2,

        /// <summary>RenderProg_Stage3.</summary>
        RenderProg_Stage3,

        /// <summary>RenderProg_Stage4.</summary>
        RenderProg_Stage4,

        /// <summary>RenderProg_Stage5.</summary>
        RenderProg_Stage5,

        /// <summary>RenderProg_Stage6.</summary>
        RenderProg_Stage6,

        /// <summary>RenderProg_Stage7.</summary>
        RenderProg_Stage7,

        /// <summary>RenderProg_Stage8.</summary>
        RenderProg_Stage8,

        /// <summary>RenderProg_Stage9.</summary>
        RenderProg_Stage9,

        /// <summary>RenderFlat_EnterInFlattener.</summary>
        RenderFlat_EnterInFlattener = 100,

        /// <summary>RenderFlat_FindObjectsInvolvedInTransparency.</summary>
        RenderFlat_FindObjectsInvolvedInTransparency,

        /// <summary>RenderFlat_TextHeuristics.</summary>
        RenderFlat_TextHeuristics,

        /// <summary>RenderFlat_IdentifyingComplexityRegion.</summary>
        RenderFlat_IdentifyingComplexityRegion,

        /// <summary>RenderFlat_ComputingComplexityRegionClippath.</summary>
        RenderFlat_ComputingComplexityRegionClippath,

        /// <summary>RenderFlat_EnterInPlanarMap.</summary>
        RenderFlat_EnterInPlanarMap,

        /// <summary>RenderFlat_FlattenAtomicRegions.</summary>
        RenderFlat_FlattenAtomicRegions,

        /// <summary>RenderFlat_RasterizingComplexityRegion.</summary>
        RenderFlat_RasterizingComplexityRegion,

    }

    /// <summary>
    /// Severity of a reported message. The values rise with severity, so keep this order if
    /// messages are filtered by comparing values.
    /// </summary>
    public enum ReportType
	{
		/// <summary>
		/// Zero is the default, so an unset report type reads as a note rather than an error.
		/// </summary>
		Note = 0,
		Warning = 1,
		Error = 2,
	}

    /// <summary>Defines the resource object types that can be part of a PDSResources dictionary</summary>
    public enum ResourceType {

        /// <summary>ExtGState.</summary>
        ExtGState = 0,

        /// <summary>ColorSpace.</summary>
        ColorSpace,

        /// <summary>Pattern.</summary>
        Pattern,

        /// <summary>Shading.</summary>
        Shading = 4,

        /// <summary>XObject.</summary>
        XObject,

        /// <summary>Font.</summary>
        Font,

        /// <summary>ProcSet.</summary>
        ProcSet,

        /// <summary>Properties.</summary>
        Properties,
    }

    /// <summary>
    /// Values are implicit, running from 0 for Text to 7 for FieldDataSize. Inserting or reordering
    /// members renumbers every later one.
    /// </summary>
    public enum SchemaFieldSubtype
	{
		Text,
		Date,
		Number,
		FieldData,
		Description,
		ModificationDate,
		CreationDate,
		FieldDataSize
	}

    /// <summary>
    /// Controls which fonts are written out with each separation plate.
    /// </summary>
    public enum SeparationFontOptions {

        /// <summary>Embedded fonts will not be emitted.</summary>
        DontEmbedFonts = 0,

        /// <summary>All embedded fonts are emitted.</summary>
        EmitAllEmbeddedFonts = 1,

        /// <summary>All fonts used on a given separation are emitted, whether they were previously embedded in the original file or not. Not currently supported.</summary>
        EmitAllFonts = 2,
    }

    /// <summary>Specifies how the official Separation Color Space should handle the default color space and device independence for the colors used in the plate.</summary>
    public enum SeparationPreviewOptions {

        /// <summary>Colorant name is the name of the color space</summary>
        EmitColorant = 0,

        /// <summary>Colorant name is /None</summary>
        DontEmitColorant,

        /// <summary>DeviceN (PS Type 1) color model name is ignored when separating to printer color.</summary>
        ConvertToProcess,
    }

    /// <summary>
    /// Selects how the signature field is found or made. Zero is the default, so an unset value
    /// searches for the first unsigned field.
    /// </summary>
    public enum SignatureFieldID
	{
		SearchForFirstUnsignedField = 0,
		/// <summary>
		/// The field is given by its Cos object rather than by name.
		/// </summary>
		FieldCosObject = 1,
		/// <summary>
		/// The field is looked up by its fully qualified name.
		/// </summary>
		FullyQualifiedFieldName = 2,
		/// <summary>
		/// A new field is created under the qualified name given.
		/// </summary>
		CreateFieldWithQualifiedName = 3
	}

    /// <summary>
    /// Kind of signature to produce. Zero, the default, is CMS.
    /// </summary>
    public enum SignatureType
	{
		CMS=0,
		/// <summary>
		/// RFC 3161 is the time-stamp protocol, so this yields a time-stamp token rather than a
		/// signer's signature.
		/// </summary>
		RFC3161=1,
		PADES=2
	}

    /// <summary>Flags used to specify whether Smoothing is off for a particular type of object.</summary>
    [System.Flags]
    public enum SmoothFlags
    {
        /// <summary>No smoothing (aliasing)</summary>
        None                            = 0,

        /// <summary>Text antialiasing</summary>
        Text                            = 0x0001,

        /// <summary>Line Art antialiasing</summary>
        LineArt                         = 0x0002,

        /// <summary>Image antialiasing</summary>
        Image                           = 0x0004,

        /// <summary>Bicubic resample and anti-alias - this is the Acrobat PDL ImageSmoothing setting.</summary>
        ImageBicubicResampleAndAntiAlias= 0x0008,

        /// <summary>Bicubic resample</summary>
        ImageBicubicResample            = 0x0010,

        /// <summary>Linear resample - this is the Acrobat PDL AntiAliasToGrayscale setting.</summary>
        ImageLinearResample             = 0x0020,

        /// <summary>Anti-alias</summary>
        ImageAntiAliasOnly              = 0x0040,

        /// <summary>Text antialiasing Draft display resolution</summary>
        TextAntiAliasEnableDDR          = 0x0080,

        /// <summary>Text antialiasing preview</summary>
        TextAntiAliasEnablePreview      = 0x0100,
    }

    /// <summary>
    /// Byte order for TIFF output. Host uses whichever order the running platform uses, so the
    /// bytes written can differ between machines.
    /// </summary>
    public enum TIFFByteOrder {

        /// <summary>Big endian (Motorola order).</summary>
        BigEndian = 0,

        /// <summary>Little endian (Intel order).</summary>
        LittleEndian,

        /// <summary>Platform specific.</summary>
        Host,
    }

    /// <summary>Defines temporary storage when the document is being built.</summary>
    public enum TempStoreType {

        /// <summary>Store on disk for reduced memory during operation.</summary>
        Disk = 1,

        /// <summary>Store in memory for faster operation.</summary>
        Memory,
    }

    /// <summary>
    /// Bit flags, so members may be combined with bitwise OR and tested with HasFlag or a mask.
    /// </summary>
    [System.Flags]
    public enum TextFlags {
        /// <summary>TextRun.</summary>
        TextRun         = 0x0001,

        /// <summary>TextChar.</summary>
        TextChar        = 0x0002,

        /// <summary>TextPageSpace.</summary>
        TextPageSpace   = 0x0004,

        /// <summary>TextGetBounds.</summary>
        TextGetBounds   = 0x0008,
    }

    /// <summary>
    /// Values 0 to 7 match the PDF text rendering mode operand of the Tr operator, so casting
    /// between the number and this enum keeps the meaning. Modes 4 to 7 repeat 0 to 3 and also add
    /// the glyphs to the clipping path.
    /// </summary>
    public enum TextRenderMode {

        /// <summary>Fill.</summary>
        Fill = 0,

        /// <summary>Stroke.</summary>
        Stroke,

        /// <summary>FillThenStroke.</summary>
        FillThenStroke,

        /// <summary>Invisible.</summary>
        Invisible,

        /// <summary>FillAndAddToClipPath.</summary>
        FillAndAddToClipPath,

        /// <summary>StrokeAndAddToClipPath.</summary>
        StrokeAndAddToClipPath,

        /// <summary>FillThenStrokeAndAddToClipPath.</summary>
        FillThenStrokeAndAddToClipPath,

        /// <summary>InvisibleAddToClipPath.</summary>
        InvisibleAddToClipPath,
    }

    /// <summary>
    /// Zero, Top, is the default of the type.
    /// </summary>
    public enum VerticalAlignment
	{
		Top,
		Center,
		Bottom
	}

    /// <summary>
    /// Matches the PDF optional content membership policy. AllOn is visible only when every listed
    /// group is on. AnyOn is visible when at least one is on. AnyOff is visible when at least one
    /// is off. AllOff is visible only when every group is off.
    /// </summary>
    public enum VisibilityPolicy
	{
		/// <summary>
		/// Zero is the default, so an unset policy requires every group to be on.
		/// </summary>
		AllOn,
		AnyOn,
		AnyOff,
		AllOff
	}

    /// <summary>Options for drawing a watermark. Use with WatermarkDraw.</summary>
    public enum WatermarkDrawOption
    {
        /// <summary>Draw watermark as an annotation if possible, else draw watermark as a FormXObject if necessary.</summary>
        TryAnnotation = 0,

        /// <summary>Draw watermark with FormXObject drawn with content stream, else draw watermark as watermark annotation.</summary>
        TryFormXObject,

        /// <summary>Draw watermark as an annotation, which may fail.</summary>
        Annotation,

        /// <summary>Draw watermark as a FormXObject drawn by a content drawing operator.</summary>
        FormXObject
    }

    /// <summary>Specify the minimum DPI of image to downsample for web optimization.</summary>
	public enum WebDownsamplingDPI
	{
        /// <summary>No downsampling.</summary>
		Disabled = -1,

        /// <summary>Downsample if image resolves to DPI above 300.</summary>
		DPI300 = 0,

        /// <summary>Downsample if image resolves to DPI above 75.</summary>
		DPI75 = 1,

        /// <summary>Downsample if image resolves to DPI above 150.</summary>
		DPI150 = 2,

        /// <summary>Downsample if image resolves to DPI above 600.</summary>
        DPI600 = 3,

        /// <summary>Downsample if image resolves to DPI above 1200.</summary>
        DPI1200 = 4
	}

    /// <summary>Enum used as input to PDMWebOptimizationOptions for specifying what image format to use.</summary>
    public enum WebImageCompression
    {
        /// <summary>Images are compressed using JPEG compression.</summary>
        JPEG = 0,

        /// <summary>Images are compressed using lossless compression, as specified by the <see href="https://www.w3.org/TR/png/">Portable Network Graphics</see> specification.</summary>
        Lossless = 1
    }

    /// <summary>Enum used as input to PDMWebOptimizationOptions for specifying the page orientation to use.</summary>
    public enum WebPageOrientation
    {
        /// <summary>Output pages are in portrait orientation.</summary>
        Portrait = 0,
        /// <summary>Output pages are in landscape orientation.</summary>
        Landscape = 1
    }

    /// <summary>Enum used as input to PDMWebOptimizationOptions for specifying some standard page sizes.</summary>
    public enum WebPageSize
    {
        /// <summary>
        /// At 72 points per inch this is 612 by 792 points.
        /// </summary>
        Letter = 0,  //!< 8.5-inches x 11-inches
        /// <summary>
        /// At 72 points per inch this is 612 by 1008 points.
        /// </summary>
        Legal = 1,   //!< 8.5-inches x 14-inches
        /// <summary>
        /// At 72 points per inch this is 792 by 1224 points.
        /// </summary>
        Ledger = 2,  //!< 11-inches x 17-inches
        /// <summary>
        /// ISO 216 size, 297 by 420 millimetres.
        /// </summary>
        A3 = 3,      //!< A3 ISO expansion of A series.
        /// <summary>
        /// ISO 216 size, 210 by 297 millimetres.
        /// </summary>
        A4 = 4,      //!< A4 ISO expansion of A series.
        /// <summary>
        /// ISO 216 size, 148 by 210 millimetres.
        /// </summary>
        A5 = 5,      //!< A5 ISO expansion of A series.
        /// <summary>
        /// The value fixes no dimensions, so the width and height have to come from somewhere else.
        /// </summary>
        Custom = 6   //!< Custom size.
    }

    /// <summary>Enum used as input to PDMWebOptimizationOptions which specify available viewport presets.</summary>
    public enum WebViewportPreset
    {
        /// <summary>Displays the document as it will appear when printed on a typical desktop web browser. Uses a viewport width of 1200px.</summary>
        Desktop = 0,

        /// <summary>Displays the document as it will appear when viewed at a smaller scale, as might appear on mobile browsers. Uses a viewport width of 400px.</summary>
        Mobile = 1,

        /// <summary>Displays the document as it will appear when viewed at a medium scale, as might appear on tablet browsers. Uses a viewport width of 800px.</summary>
        Tablet = 2,

        /// <summary>Allows the user to set a custom viewport width and height.</summary>
        Custom = 3
    }

    /// <summary>
    /// Bit flags that describe one word. The highest bit, ExtCharOffsets at 0x100000, is bit 20, so
    /// every combination fits in the int backing type.
    /// </summary>
    [System.Flags]
    public enum WordAttributeFlags
    {

        /// <summary>HasNonalphanum</summary>
        HasNonalphanum = 0x0001,

        /// <summary>HasLetter</summary>
        HasLetter = 0x0002,

        /// <summary>HasUppercase</summary>
        HasUppercase = 0x0004,

        /// <summary>HasDigit</summary>
        HasDigit = 0x0008,

        /// <summary>HasPunctuation</summary>
        HasPunctuation = 0x0010,

        /// <summary>HasHyphen</summary>
        HasHyphen = 0x0020,

        /// <summary>HasSoftHyphen</summary>
        HasSoftHyphen = 0x0040,

        /// <summary>HasLigature</summary>
        HasLigature = 0x0080,

        /// <summary>HasLeadingPunctuation</summary>
        HasLeadingPunctuation = 0x0100,

        /// <summary>HasTrailingPunctuation</summary>
        HasTrailingPunctuation = 0x0200,

        /// <summary>HasUnmappedCharacters</summary>
        HasUnmappedCharacters = 0x0400,

        /// <summary>AdjacentToSpace</summary>
        AdjacentToSpace = 0x0800,

        /// <summary>Rotated</summary>
        Rotated = 0x1000,

        /// <summary>VerticalFlow</summary>
        VerticalFlow = 0x2000,

        /// <summary>WordBreak</summary>
        WordBreak = 0x4000,

        /// <summary>LastWordOnLine</summary>
        LastWordOnLine = 0x8000,

        /// <summary>FrontTab</summary>
        FrontTab = 0x10000,

        /// <summary>EncodingWarning</summary>
        EncodingWarning = 0x20000,

        /// <summary>ReverseDirection</summary>
        ReverseDirection = 0x40000,

        /// <summary>WordIsUnicode</summary>
        WordIsUnicode = 0x80000,

        /// <summary>ExtCharOffsets</summary>
        ExtCharOffsets = 0x100000,
    };

    /// <summary>
    /// Apart from Latest, each value equals its version number. Nothing is defined for 1.
    /// </summary>
    public enum WordFinderVersion
	{
		/// <summary>
		/// Zero is the default of the type, so an unset value asks for the latest word finder.
		/// </summary>
		Latest = 0,
		Version2 = 2,
		/// <summary>
		/// Implicitly 3, following Version2.
		/// </summary>
		Version3,
		/// <summary>
		/// Implicitly 4.
		/// </summary>
		Version4
	}

    /// <summary>
    /// Zero is the default of the type, so an unset mode is horizontal.
    /// </summary>
    public enum WritingMode
    {
        Horizontal = 0,
        Vertical = 1,
	}

    /// <summary>
    /// Numbering starts at 1, so default(XFAFormExportType), which is 0, is not a named member. A
    /// zero from an uninitialised field falls outside the valid values.
    /// </summary>
    public enum XFAFormExportType
    {
        XML = 1,
        XFD = 2,
        XDP = 3
    }
}
