/* Stand-in for the native PDF library DL210PDFLPINVOKE: the wrapper types (part 016) whose object
   factories the wrapper registers, one X(...) each, in the order of its registrations. */
#define FACTORY_TYPES \
  X(BaseInputNozzle) X(BaseOutputNozzle) X(Action) X(Annotation) X(AxialShadingPattern) X(Bookmark) X(CalGrayColorSpace) \
  X(CalRGBColorSpace) X(CancelProc) X(CircleAnnotation) X(Clip) X(ClosePath) X(Collection) X(CollectionSchema) X(CollectionSchemaField) \
  X(CollectionSortItem) X(Color) X(ColorConvertActions) X(ColorConvertParams) X(ColorSpace) X(ColorValueConverter) X(Container) \
  X(Content) X(CurveTo) X(CurveToV) X(CurveToY) X(DeviceNColorSpace) X(DocTextFinder) X(DocTextFinderMatch) X(DocTextFinderQuadInfo) \
  X(Document) X(DrawParams) X(Element) X(EncodingInfo) X(ExponentialFunction) X(ExtendedGraphicState) X(FileAttachment) \
  X(FileSpecification) X(FlattenTransparencyParams) X(Font) X(Form) X(FreeTextAnnotation) X(Function) X(GoToAction) X(GraphicState) \
  X(Group) X(HighlightAnnotation) X(ICCBasedColorSpace) X(Image) X(ImageCollection) X(ImageData) X(ImageSaveParams) \
  X(IndexedColorSpace) X(Ink) X(InkAnnotation) X(LabColorSpace) X(LanguageSetting) X(LaunchAction) X(Library) X(LineAnnotation) X(LineTo) \
  X(LinkAnnotation) X(LogParams) X(Matrix) X(MoveTo) X(NameTree) X(NamedColorSpace) X(NamedFunction) X(NumberTree) X(OCREngine) X(OCRParams) \
  X(OptionalContentConfig) X(OptionalContentContext) X(OptionalContentGroup) X(OptionalContentMembershipDict) \
  X(OptionalContentOrderArray) X(OptionalContentOrderLeaf) X(OptionalContentOrderNode) X(PDFAConvertParams) X(PDFArray) \
  X(PDFBoolean) X(PDFDict) X(PDFInteger) X(PDFName) X(PDFObject) X(PDFObjectEnumProc) X(PDFOptimizer) X(PDFReal) X(PDFStream) X(PDFString) \
  X(PDFXConvertParams) X(Page) X(PageImageParams) X(PageLabel) X(PaperSource) X(Path) X(Pattern) X(Point) X(PolyLineAnnotation) \
  X(PolygonAnnotation) X(PostScript) X(PostScriptCalculatorFunction) X(PrintCancelProc) X(PrintParams) X(PrintProgressProc) \
  X(PrintUserParams) X(ProgressMonitor) X(QRColor) X(QREncodeParams) X(Quad) X(Rect) X(RectSegment) X(Redaction) X(RemoteDestination) \
  X(RemoteGoToAction) X(RenderProgressProc) X(ReportProc) X(RolledBackDocument) X(Segment) X(SeparationColorSpace) \
  X(SeparationParams) X(SeparationPlate) X(Shading) X(ShadingPattern) X(SignDoc) X(SquareAnnotation) X(StructElement) X(StructTreeRoot) \
  X(Style) X(StyleTransition) X(Text) X(TextMarkupAnnotation) X(TextRun) X(TextState) X(URIAction) X(UnderlineAnnotation) \
  X(ViewDestination) X(WatermarkParams) X(WatermarkTextParams) X(WebConvertInfo) X(WebToPDFConvertParams) X(Word) X(WordFinder) \
  X(WordProc) X(XPSConvertParams) X(FormsExtensionVersionRec) X(JavaStreamFile) X(OutputNozzle) X(DocTextFinderConfig) X(PageRange) \
  X(WordFinderConfig)
