using System;

namespace Dalrifen.PDFL
{
    /// <summary>
    /// values for relationship entry of document or PDF/A file specification level and associated files.
    /// </summary>
    public enum AFRelationship
    {

        Source           = 0,

        Data             = 1,

        Alternative      = 2,

        Supplement       = 3,

        EncryptedPayload = 4,

        FormData         = 5,

        Schema           = 6,

        Unspecified      = 7,

    }

    /// <summary>
    /// What format to export to.
    /// </summary>
    public enum AcroFormExportType
    {

        /// <summary>
        /// Values start at 1 and match AcroFormImportType one for one, so a cast between the two
        /// keeps the format. A default-initialized value is 0 and names no format.
        /// </summary>
        XFDF = 1,

        FDF = 2,


        XML = 3,

    }

    /// <summary>
    /// What format to import from.
    /// </summary>
    public enum AcroFormImportType
    {

        XFDF = 1,


        FDF = 2,


        XML = 3,

    }

    /// <summary>
    /// Stream compression to use when saving.
    /// </summary>
    public enum CompressionCode
    {
        /// <summary>
        /// compression allowed by following table 
        /// </summary>
        Default = 0,


        /// <summary>
        /// synonym for pdfffilterHexEncode 
        /// </summary>
        NONE,


        /// <summary>
        /// synonym for pdfffilterFlateEncode
        /// </summary>
        FLATE,


        /// <summary>
        /// synonym for pdfffilterLZWEncode
        /// </summary>
        LZW,


        /// <summary>
        /// synonym for pdfffilterCCITTFaxEncode with k = 0 
        /// </summary>
        G3,


        /// <summary>
        /// synonym for pdfffilterCCITTFaxEncode with k = -1 
        /// </summary>
        G4,


        /// <summary>
        /// synonym for pdfffilterDCTEncode 
        /// </summary>
        DCT,
    }

    /// <summary>
    /// values for the credential storage
    /// </summary>
    public enum CredentialDataFmt
    {

        NonPFX = 0,

        PFX,

    }

    /// <summary>
    /// values for the credential storage
    /// </summary>
    public enum CredentialStorageFmt
    {

        OnDisk = 0,


        /// <summary>
        /// plugin specific support
        /// </summary>
        InMemory,

    }

    /// <summary>
    /// values for the digest supported by plugins
    /// </summary>
    public enum DigestCategory
    {

        Sha1 = 0,

        Sha224,

        Sha256,

        Sha384,

        Sha512,

    }

    /// <summary>
    /// Used to display engine.
    /// </summary>
    public enum DisplayTraits
    {
        /// <summary>
        /// This enum has no [Flags] attribute, yet from KDisplayName on each member is a separate
        /// bit, so traits combine with bitwise OR. For such a combination ToString prints the
        /// number. KDisplayAll takes bit 0 itself rather than being the union of the others.
        /// </summary>
        KDisplayNone = 0,


        KDisplayAll = 1,


        KDisplayName = (1 << 1),


        KDisplayReason = (1 << 2),


        KDisplayLocation = (1 << 3),


        KDisplayDate = (1 << 4),


        KDisplayContactInfo = (1 << 5),


        KDisplayDN = (1 << 6),


        KDisplayLogo = (1 << 7),

    }

    /// <summary>
    /// Options for embedding fonts
    /// </summary>
    public enum FarEastFont
    {
        /// <summary>
        /// Whenever the Far East font is used on a page, it will be embedded in the PDF document.
        /// </summary>
        DownloadAll = 0,


        /// <summary>
        /// Regardless of the usage on the page, never add Far East fonts to the PDF document.
        /// </summary>
        DownloadNone = 1,


        PrintAsImage = 2,
    }

    /// <summary>
    /// Enum for getting / setting the alignment of text commentary in a rubber stamp.One of defined constants as declared in PDRstamp.h
    /// </summary>
    public enum HorizontalAlignment
    {

        Left = 0,


        /// <summary>
        /// Right is 2 and Center is 1 despite the declaration order. Code that compares or steps
        /// through these by value sees Left, Center, Right.
        /// </summary>
        Right = 2,


        Center = 1,

    }

    /// <summary>
    /// Types of recognized images.
    /// </summary>
    public enum ImageType
    {
        Invalid = 0,


        TIFF = 1,


        JPEG = 2,


        BMP = 3,


        PNG = 4,


        GIF = 5,
    }

    /// <summary>
    /// Determines how often lists should be included for a given cropping marks
    /// </summary>
    public enum Inclusion
    {

        OncePerDocument = 0,


        OnEveryPage,


        Never,


        WhenNeeded,


        ByRange,

    }

    /// <summary>
    /// values for ink types
    /// </summary>
    public enum InkTypes
    {

        Normal = 0,


        Transparent,


        Opaque,


        OpaqueIgnore,

    }

    /// <summary>
    /// Determines the language to use for an OCR operation.
    /// </summary>
    public enum Language
    {
        /// <summary>
        /// Every member after English takes an implicit value from its position, so Korean is 14
        /// and Afrikaans is 16. Inserting or removing a member renumbers everything after it.
        /// </summary>
        English = 0,


        Dutch,


        French,


        German,


        Italian,


        Portuguese,


        Spanish,


        Arabic,


        ChineseTraditional,


        ChineseTraditionalVertical,


        ChineseSimplified,


        ChineseSimplifiedVertical,


        Japanese,


        JapaneseVertical,


        Korean,


        KoreanVertical,


        Afrikaans,


        Amharic,


        Assamese,


        Azerbaijani,


        AzerbaijaniCyrillic,


        Belarusian,


        Bengali,


        Tibetan,


        Bosnian,


        Breton,


        Bulgarian,


        Catalan,


        Corsican,


        Cebuano,


        Czech,


        Cherokee,


        Welsh,


        Danish,


        DanishFraktur,


        Dzongkha,


        Greek,


        EnglishMiddle,


        Esperanto,


        MathEquationDetection,


        Estonian,


        Faroese,


        Basque,


        Persian,


        Finnish,


        Filipino,


        GermanFraktur,


        FrenchMiddle,


        Frisian,


        Irish,


        Galician,


        ScottishGaelic,


        GreekAncient,


        Gujarati,


        Haitian,


        Hebrew,


        Hindi,


        Croatian,


        Hungarian,


        Inuktitut,


        Indonesian,


        Icelandic,


        ItalianOld,


        Javanese,


        Kannada,


        Georgian,


        GeorgianOld,


        Kazakh,


        CentralKhmer,


        Kyrgyz,


        Kurmanji,


        Lao,


        Latin,


        Latvian,


        Lithuanian,


        Luxembourgish,


        Malayalam,


        Marathi,


        Macedonian,


        Maltese,


        Mongolian,


        Maori,


        Malay,


        Burmese,


        Nepali,


        Norwegian,


        Occitan,


        Oriya,


        OrientationAndScriptDetection,


        Panjabi,


        Polish,


        Pashto,


        Quechua,


        Romanian,


        Russian,


        Sanskrit,


        Sinhala,


        Slovak,


        SlovakFraktur,


        Slovenian,


        Sindhi,


        SpanishOld,


        Albanian,


        Serbian,


        SerbianLatin,


        Sundanese,


        Swahili,


        Swedish,


        Tamil,


        Tatar,


        Telugu,


        Tajik,


        Tagalog,


        Thai,


        Tigrinya,


        Tonga,


        Turkish,


        Uyghur,


        Ukrainian,


        Urdu,


        Uzbek,


        UzbekCyrillic,


        Vietnamese,


        Yiddish,


        Yoruba,

    }

    /// <summary>
    /// Used for SetDefaultWL
    /// </summary>
    public enum LineCap
    {

        ButtCap = 0,


        RoundCap = 1,


        SquareCap = 2,

    }

    /// <summary>
    /// Various Line Endings for annotations with edges(Line, Polyline).
    /// </summary>
    public enum LineEndingStyle
    {

        Square = 0,


        Circle = 1,


        Diamond = 2,


        OpenArrow = 3,


        ClosedArrow = 4,


        Butt = 5,


        ReverseOpenArrow = 6,


        ReverseClosedArrow = 7,


        Slash = 8,


        /// <summary>
        /// None is 9 and comes last, so a default-initialized LineEndingStyle is Square rather than
        /// None.
        /// </summary>
        None = 9,

    }

    /// <summary>
    /// Used for SetDefaultWL
    /// </summary>
    public enum LineJoin
    {

        MiterJoin = 0,


        RoundJoin = 1,


        BevelJoin = 2,

    }

    /// <summary>
    /// Options for Setting a flip operation during page rendering
    /// </summary>
    public enum MirrorOptions
    {
        /// <summary>
        /// Use the default flipping.
        /// </summary>
        DontFlip = 1,


        /// <summary>
        /// Flips the along x-axis.
        /// </summary>
        FlipX = 2,


        /// <summary>
        /// Flips the image along y-axis.
        /// </summary>
        FlipY = 4,


        /// <summary>
        /// Flips the image along both the x and y axis.
        /// </summary>
        FlipXY = 8,
    }

    /// <summary>
    /// Allowed values for MissingFontStrategyData structure.
    /// If strategy is ReplacementText then strategy data should
    /// be character to replace missing character.
    /// </summary>
    public enum MissingFontStrategy
    {

        /// <summary>
        /// RaiseAnException is 0, so a default-initialized MissingFontStrategy raises rather than
        /// ignores or replaces.
        /// </summary>
        RaiseAnException = 0,


        IgnoreMissingFont = 1,


        ReplacementText = 2,

    }

    /// <summary>
    /// Indicates the base state when saving optional content.
    /// </summary>
    public enum OptionalContentBaseState
    {
        /// <summary>
        /// Set the base state of all optional content to off.
        /// </summary>
        BaseStateOff = 0,


        /// <summary>
        /// Set the base state of all optional content to on.
        /// </summary>
        BaseStateOn = 1,


        /// <summary>
        /// Do not change the base state of the optional content.
        /// </summary>
        BaseStateUnchanged = 2,
    }

    /// <summary>
    /// Indicates the optional content to draw during page drawing.
    /// </summary>
    public enum OptionalContentDrawingPolicy
    {
        /// <summary>
        /// Draw only visible optional content.
        /// </summary>
        VisibleOptionalContent = 0,


        /// <summary>
        /// Draw all optional content.
        /// </summary>
        AllOptionalContent = 1,


        /// <summary>
        /// Draw no optional content.
        /// </summary>
        NoOptionalContent = 2,
    }

    /// <summary>
    /// Overprint mode values with respect to opaque images.One of defined constants as declared in PDEGraphicState.h
    /// </summary>
    public enum OverprintMode
    {

        EraseComponent = 0,


        LeaveUnchanged = 1,

    }

    /// <summary>
    /// values for forms types
    /// </summary>
    public enum PDDocFormsType
    {

        /// <summary>
        /// Numbering starts at 1, so default(PDDocFormsType) is 0, which matches no member, not
        /// even None. DynamicXFA, StaticXFA and AcroForms follow as 2, 3 and 4.
        /// </summary>
        None = 1,


        DynamicXFA,


        StaticXFA,


        AcroForms,

    }

    /// <summary>
    /// Result of comparing two PDFObject objects.
    /// </summary>
    public enum PDFObjectComparison
    {
        /// <summary>
        /// First is less than the second
        /// </summary>
        Less = 0,


        /// <summary>
        /// The objects are equal
        /// </summary>
        Equal = 1,


        /// <summary>
        /// First is greater than the second
        /// </summary>
        Greater = 2,
    }

    /// <summary>
    /// Options you can specify for the PDFOptimizer.
    /// </summary>
    public enum PDFOptimizerOption
    {

        /// <summary>
        /// The members after this one take implicit values counting up by one, so
        /// DiscardUnusedFonts is 40 and PDFOptimizerLastOption is 41. Inserting a member anywhere
        /// except directly before PDFOptimizerLastOption shifts every later value.
        /// </summary>
        PDFOptimizerDownsampleColor = 1,


        PDFOptimizerRecompressColor,


        PDFOptimizerDownsampleGray,


        PDFOptimizerRecompressGray,


        PDFOptimizerDownsampleBW,


        PDFOptimizerRecompressBW,


        PDFOptimizerDownsampleRecompressOnlyIfSmaller,


        PDFOptimizerDiscardAlternateImages,


        PDFOptimizerSubsetAllEmbeddedFonts,


        PDFOptimizerRemoveAllEmbeddedFonts,


        PDFOptimizerRemoveAllBase14Fonts,


        PDFOptimizerMergeDuplicateFonts,


        PDFOptimizerDiscardBookmarks,


        PDFOptimizerDiscardAcroforms,


        PDFOptimizerDiscardOutputIntent,


        PDFOptimizerDiscardThumbnails,


        PDFOptimizerDiscardPageLabels,


        PDFOptimizerDiscardNameTrees,


        PDFOptimizerDiscardStructureTrees,


        PDFOptimizerDiscardFileAttachments,


        PDFOptimizerDiscardXMPPadding,


        PDFOptimizerDiscardUnusedForms,


        PDFOptimizerDiscardPieceData,


        PDFOptimizerCompressStreams,


        PDFOptimizerReplaceLZW,


        PDFOptimizerDiscardMetadata,


        PDFOptimizerDiscardDocumentInfo,


        PDFOptimizerOptimizeContentStreams,


        PDFOptimizerLinearize,


        PDFOptimizerDiscardDuplicateForms,


        PDFOptimizerDiscardDuplicateObjects,


        PDFOptimizerDiscardASCIIFilters,


        PDFOptimizerDiscardComments,


        PDFOptimizerDiscardAnnotations,


        PDFOptimizerDiscardJavaScriptActions,


        PDFOptimizerFlattenOptionalContent,


        PDFOptimizerResubsetSubsetFonts,


        PDFOptimizerDownConvert16To8BpcImages,


        PDFOptimizerDiscardUnusedImages,


        /// <summary>
        /// A loop from PDFOptimizerDownsampleColor up to, but not including, PDFOptimizerLastOption
        /// visits all 40 options. New options belong above PDFOptimizerLastOption so they stay
        /// inside that range.
        /// </summary>
        PDFOptimizerDiscardUnusedFonts,


        /// <summary>
        /// Not for use in API calls. Used for enumerators only.
        /// </summary>
        PDFOptimizerLastOption,

    }

    /// <summary>
    /// Identifies PDFA conversion options.
    /// </summary>
    public enum PDFProcessorPDFAConversionOption
    {

        /// <summary>
        /// Values are implicit from 0 and alternate RGB then CMYK, so even values are RGB targets
        /// and odd ones CMYK. KPDFProcessorConvertToPDFA2bRGB is 6 and
        /// KPDFProcessorConvertToPDFA4fCMYK is 21. Inserting one member breaks the pairing for all
        /// that follow.
        /// </summary>
        KPDFProcessorConvertToPDFA1aRGB,


        KPDFProcessorConvertToPDFA1aCMYK,


        KPDFProcessorConvertToPDFA1bRGB,


        KPDFProcessorConvertToPDFA1bCMYK,


        KPDFProcessorConvertToPDFA2aRGB,


        KPDFProcessorConvertToPDFA2aCMYK,


        KPDFProcessorConvertToPDFA2bRGB,


        KPDFProcessorConvertToPDFA2bCMYK,


        KPDFProcessorConvertToPDFA2uRGB,


        KPDFProcessorConvertToPDFA2uCMYK,


        KPDFProcessorConvertToPDFA3aRGB,


        KPDFProcessorConvertToPDFA3aCMYK,


        KPDFProcessorConvertToPDFA3bRGB,


        KPDFProcessorConvertToPDFA3bCMYK,


        KPDFProcessorConvertToPDFA3uRGB,


        KPDFProcessorConvertToPDFA3uCMYK,


        KPDFProcessorConvertToPDFA4RGB,


        KPDFProcessorConvertToPDFA4CMYK,


        KPDFProcessorConvertToPDFA4eRGB,


        KPDFProcessorConvertToPDFA4eCMYK,


        KPDFProcessorConvertToPDFA4fRGB,


        KPDFProcessorConvertToPDFA4fCMYK,

    }

    /// <summary>
    /// Identifies the PDFX conversion profiles for colour conversion
    /// </summary>
    public enum PDFProcessorPDFXConversionOption
    {

        KPDFProcessorConvertToPDFX1a2001,


        KPDFProcessorConvertToPDFX32003,


        KPDFProcessorConvertToPDFX42010,


        KPDFProcessorConvertToPDFX62020,

    }

    /// <summary>
    /// One of defined constants as declared in PDStream.h
    /// </summary>
    public enum PDFStreamOpenMode
    {

        /// <summary>
        /// raw    : no filters performed on stream i.e. compressed data if so filtered unless caller specifies "doDontUncompress"
        /// </summary>
        Raw = 0,

        Unfiltered,

        Filtered,
    }

    /// <summary>
    /// Types of PDFX/Lite conversion
    /// </summary>
    public enum PDFXConvertType
    {

        /// <summary>
        /// X1a, X3, X4 and X6 are 0 to 3 in the same order as PDFProcessorPDFXConversionOption, so
        /// the two line up by value as long as neither is reordered.
        /// </summary>
        X1a = 0,


        X3,


        X4,


        X6,

    }

    /// <summary>
    /// Identifies settings for compression of colour images in conversion to plan/seps format.
    /// </summary>
    public enum PDFlattenerColorCompSet
    {

        KPDFlattenerJpegCompression = 0,


        KPDFlattenerZipCompression,


        KPDFlattenerJpeg2000Compression,

    }

    /// <summary>
    /// Identifies settings for compression of grayscale images in conversion to plan/seps format.
    /// </summary>
    public enum PDFlattenerGrayscaleCompSet
    {

        KPDFlattenerGrayJpegCompression = 0,


        KPDFlattenerGrayZipCompression,


        KPDFlattenerGrayJpeg2000Compression,

    }

    /// <summary>
    /// Identifies settings for compression of monochrome images in conversion to plan/seps format.
    /// </summary>
    public enum PDFlattenerMonochromeCompSet
    {

        KPDFlattenerMonoCCITTGroup3Compression = 0,


        KPDFlattenerMonoCCITTGroup4Compression,


        KPDFlattenerMonoZipCompression,


        KPDFlattenerMonoRunLengthCompression,

    }

    /// <summary>
    /// Identifies settings for quality objective in image compression.
    /// </summary>
    public enum PDFlattenerQualitySetting
    {

        /// <summary>
        /// Values rise with quality from 0 to 4, so Minimum &lt; Maximum compares as expected.
        /// Jpeg2000Lossless is 5 and sorts after Maximum.
        /// </summary>
        KPDFlattenerMinimum = 0,


        KPDFlattenerLow,


        KPDFlattenerMedium,


        KPDFlattenerHigh,


        KPDFlattenerMaximum,


        KPDFlattenerJpeg2000Lossless,

    }

    /// <summary>
    /// values for inserting pages.
    /// </summary>
    [Flags]
    public enum PageDeleteFlags
    {

        /// <summary>
        /// No member is 0, so a default-initialized value holds no named flag. Normal is bit 0 and
        /// combines with DoNotParseStructureTree as 3.
        /// </summary>
        Normal = 1,


        DoNotParseStructureTree = 2,

    }

    /// <summary>
    /// Values for cropping mark.
    /// </summary>
    [Flags]
    public enum PageMarkFlags
    {
        /// <summary>
        /// Each mark is its own bit, so marks combine with OR; CropMarks | BleedMarks is 12.
        /// </summary>
        ColorBars = 1,


        RegistrationMarks = 2,


        CropMarks = 4,


        BleedMarks = 8,


        PageInfo = 16,


        TrimMarks = 32,


        SlurMarks = 64,

    }

    /// <summary>
    /// Values for page modes.
    /// </summary>
    public enum PageMode
    {

        NoPreference = 0,


        DocumentOnly = 1,


        /// <summary>
        /// Bookmarks is 3 and Thumbnails is 2, although they are declared in the other order, and
        /// no member has 5. Only the numbers count, so reordering these lines changes nothing, but
        /// reassigning a number does.
        /// </summary>
        Bookmarks = 3,


        Thumbnails = 2,


        Fullscreen = 4,


        OptionalContent = 6,


        Attachments = 7,

    }

    /// <summary>
    /// Values for page rendering result flags.
    /// </summary>
    public enum PageRenderWarning
    {

        /// <summary>
        /// AcroForm dictionary's NeedAppearance is set.
        /// </summary>
        NeedAppearancesFlagWarning = 1,


        /// <summary>
        /// Annotation had some RTS failures.
        /// </summary>
        AnnotRTSWarning = 2,


        /// <summary>
        /// Current annotation did not have a valid AP stream, so it is not rendered.
        /// </summary>
        AnnotMissingNormalAppearanceWarning = 4,


        /// <summary>
        /// The image data has less values than expected.
        /// </summary>
        LessImageDataThanExpectedWarning = 8,

    }

    /// <summary>
    /// Represents the various valid page-rotation values PDFL understands.
    /// </summary>
    public enum PageRotation
    {
        /// <summary>
        /// Values are the rotation in degrees, so adding 90 and reducing mod 360 gives the next
        /// member: 270 + 90 = 360, and 360 mod 360 = 0, which is Rotate0. Any other degree value,
        /// such as 45, is not a member.
        /// </summary>
        Rotate0 = 0,


        Rotate90 = 90,


        Rotate180 = 180,


        Rotate270 = 270,

    }

    /// <summary>
    /// Enum for getting / setting the page segmentation mode. See Tesseract's leptonica/pageseg.h
    /// header file for more details.
    /// </summary>
    public enum PageSegmentationMode
    {
        /// <summary>
        /// TesseractDotNet's psemOSDOnly constant
        /// </summary>
        OSDOnly = 0,


        /// <summary>
        /// TesseractDotNet's psemAutoOSD constant
        /// </summary>
        AutomaticOSD = 1,


        /// <summary>
        /// TesseractDotNet's psemAuto constant
        /// </summary>
        Automatic = 2,


        /// <summary>
        /// TesseractDotNet's psemSingleColumn constant
        /// </summary>
        SingleColumn = 3,


        /// <summary>
        /// TesseractDotNet's psemSingleBlockVertText constant
        /// </summary>
        SingleBlockVertical = 4,


        /// <summary>
        /// TesseractDotNet's psemSingleBlock constant
        /// </summary>
        SingleBlock = 5,


        /// <summary>
        /// TesseractDotNet's psemSingleLine constant
        /// </summary>
        SingleLine = 6,


        /// <summary>
        /// TesseractDotNet's psemSingleWord constant
        /// </summary>
        SingleWord = 7,


        /// <summary>
        /// TesseractDotNet's psemSingleWordCircle constant
        /// </summary>
        CircleWord = 8,


        /// <summary>
        /// TesseractDotNet's psemSingleChar constant
        /// </summary>
        SingleChar = 9,


        /// <summary>
        /// TesseractDotNet's psemSparseText constant
        /// </summary>
        SparseText = 10,


        /// <summary>
        /// TesseractDotNet's psemSparseTextOSD constant
        /// </summary>
        SparseTextOSD = 11,


        /// <summary>
        /// TesseractDotNet's psemRawLine constant
        /// </summary>
        RawLine = 12,
    }

    /// <summary>
    /// Special page specification constants.  Page specs greater than or equal to zero refer to an 
    /// absolute page in the document.
    /// </summary>
    public enum PageSpec
    {
        /// <summary>
        /// This PDEPageSpec constant indicates all pages.
        /// </summary>
        AllPages = -3,

        /// <summary>
        /// This PDEPageSpec constant indicates all odd pages.
        /// </summary>
        OddPagesOnly = -4,

        /// <summary>
        /// This PDEPageSpec constant indicates all even pages.
        /// </summary>
        EvenPagesOnly = -5,
    }

    /// <summary>
    /// Values for page tiling mode.
    /// </summary>
    public enum PageTilingMode
    {

        None = 0,


        TileAllPages = 1,


        TileLargePages = 2,

    }

    /// <summary>
    /// Specifies path segment type.
    /// </summary>
    public enum PathOperators
    {

        Move = 0,


        Line,


        Curve,


        RectPath,


        Close,

    }

    /// <summary>
    /// values for path paint operations
    /// </summary>
    [Flags]
    public enum PathPaintOpFlags
    {

        /// <summary>
        /// Neither is the zero value, so it is both the default and the result when no bit is set.
        /// Fill and EoFill are separate bits, and both can be present in one value.
        /// </summary>
        Neither = 0,


        Stroke = 1,


        Fill = 2,


        EoFill = 4,

    }

    /// <summary>
    /// Options for improving performance during image rendering
    /// </summary>
    public enum Performance
    {
        /// <summary>
        /// Default takes 0 implicitly, so an uninitialized Performance is Default. The others
        /// follow as 1 to 3.
        /// </summary>
        Default,

        /// <summary>
        /// Enables bilinear interpolation.
        /// </summary>
        Faster,

        /// <summary>
        /// Enables bilinear interpolation and Antialiasing.
        /// </summary>
        MoreAccuracy,


        /// <summary>
        /// Uses best quality rendering by using bilinear interpolation, Antialiasing, applying ICC Profile etc.
        /// </summary>
        BestAccuracy,
    }

    /// <summary>
    /// defined bits for document permissions
    /// </summary>
    [Flags]
    public enum PermissionFlags
    {

        None = 0,


        Open = (1 << 0),


        Secure = (1 << 1),


        Print = (1 << 2),


        Edit = (1 << 3),


        Copy = (1 << 4),


        EditNotes = (1 << 5),


        SaveAs = (1 << 6),


        Ext = (1 << 7),


        FillandSign = (1 << 8),


        Accessible = (1 << 9),


        DocAssembly = (1 << 10),


        HighPrint = (1 << 11),


        /// <summary>
        /// Bits 12 to 14 are skipped, so Owner is 32768 and FormSubmit is 65536. The bit positions
        /// carry the meaning, not the declaration order.
        /// </summary>
        Owner = (1 << 15),


        FormSubmit = (1 << 16),


        /// <summary>
        /// Used to stand for creating specific form field templates
        /// </summary>
        FormSpawnTempl = (1 << 17),


        /// <summary>
        /// At -1, All sets every bit, including bits 12 to 14 and those above 17 that no member
        /// names. A test such as value == All needs all 32 bits set, not only the named ones.
        /// </summary>
        All = -1,


        /// <summary>
        /// Settable is the sum of Print, Edit, Copy and EditNotes: 4 + 8 + 16 + 32 = 60. It is a
        /// literal rather than an OR of those members, so moving any of the four bits leaves it
        /// stale.
        /// </summary>
        Settable = 60,


        /// <summary>
        /// In two's complement, -4 has every bit set except bits 0 and 1. User therefore equals All
        /// without Open and Secure: User &amp; Open is 0, while User &amp; Print is Print.
        /// </summary>
        User = -4,

    }

    /// <summary>
    /// Operations for the following methods:
    /// </summary>
    public enum PermissionRequestOperation
    {

        /// <summary>
        /// Numbering starts at 1, so 0 is no operation. The later members count up from here, which
        /// makes BarcodePlaintext 28.
        /// </summary>
        AllOperations = 1,


        Create,


        Delete,


        Modify,


        Copy,


        Accessible,


        Select,


        Open,


        Secure,


        PrintHigh,


        PrintLow,


        FillIn,


        Rotate,


        Crop,


        Summarize,


        Insert,


        Replace,


        Reorder,


        FullSave,


        Import,


        Export,


        AnyOperation,


        UnknownOperation,


        SubmitStandalone,


        SpawnTemplate,


        Online,


        SummaryView,


        BarcodePlaintext,

    }
}
