/*
 * Builds one delegate for each Create…Object method of SWIGObjectFactory and hands it to a
 * matching SWIGRegister…Callback_PDFL call, all from the type's static constructor. The work runs
 * in two passes: first each delegate is stored in its own static field, then the stored fields are
 * passed to the registration calls in the same order. A static constructor runs at most once per
 * application domain, before the type is first used, so registration also happens once.
 * pendingObject is cleared before either pass, so it holds null when the first callback is
 * registered.
 */
namespace Dalrifen.PDFL {
internal partial class PDFLPINVOKE {
  public partial class SWIGObjectFactory {

    /// <summary>
    /// The runtime runs this constructor at most once and blocks other threads that touch the type
    /// until it finishes. If any statement here throws, the runtime wraps the exception in a
    /// TypeInitializationException. Every later use of SWIGObjectFactory in the same application
    /// domain then throws again. A failed registration therefore leaves the whole factory unusable,
    /// not just the one type being registered.
    /// </summary>
    static SWIGObjectFactory() {
      // pendingObject is the only field set here that is not tied to one type. It is set before
      // any delegate is created or registered, so no callback can be handed to registration while
      // it still holds an object.
      pendingObject = null;
      // Assigning a method group such as CreateBaseInputNozzleObject creates a new delegate
      // instance. Storing it in a static field keeps that exact instance reachable for as long as
      // the type is loaded. The second pass reads this field instead of converting the method
      // group again, so the object passed to registration is the same one being kept alive. Keep
      // every new entry in this first pass paired with a registration line below.
      BaseInputNozzleObjectFactoryDelegate = CreateBaseInputNozzleObject;
      BaseOutputNozzleObjectFactoryDelegate = CreateBaseOutputNozzleObject;
      ActionObjectFactoryDelegate = CreateActionObject;
      AnnotationObjectFactoryDelegate = CreateAnnotationObject;
      AxialShadingPatternObjectFactoryDelegate = CreateAxialShadingPatternObject;
      BookmarkObjectFactoryDelegate = CreateBookmarkObject;
      CalGrayColorSpaceObjectFactoryDelegate = CreateCalGrayColorSpaceObject;
      CalRGBColorSpaceObjectFactoryDelegate = CreateCalRGBColorSpaceObject;
      CancelProcObjectFactoryDelegate = CreateCancelProcObject;
      CircleAnnotationObjectFactoryDelegate = CreateCircleAnnotationObject;
      ClipObjectFactoryDelegate = CreateClipObject;
      ClosePathObjectFactoryDelegate = CreateClosePathObject;
      // The assignments in this pass do not depend on one another, since each writes a different
      // field from a different method. Their relative order therefore has no effect on the result.
      // For example, CollectionObjectFactoryDelegate receives CreateCollectionObject here, and the
      // second pass later passes that same field, unchanged, to
      // SWIGRegisterCollectionObjectFactoryCallback_PDFL.
      CollectionObjectFactoryDelegate = CreateCollectionObject;
      CollectionSchemaObjectFactoryDelegate = CreateCollectionSchemaObject;
      CollectionSchemaFieldObjectFactoryDelegate = CreateCollectionSchemaFieldObject;
      CollectionSortItemObjectFactoryDelegate = CreateCollectionSortItemObject;
      ColorObjectFactoryDelegate = CreateColorObject;
      ColorConvertActionsObjectFactoryDelegate = CreateColorConvertActionsObject;
      ColorConvertParamsObjectFactoryDelegate = CreateColorConvertParamsObject;
      ColorSpaceObjectFactoryDelegate = CreateColorSpaceObject;
      ColorValueConverterObjectFactoryDelegate = CreateColorValueConverterObject;
      ContainerObjectFactoryDelegate = CreateContainerObject;
      ContentObjectFactoryDelegate = CreateContentObject;
      CurveToObjectFactoryDelegate = CreateCurveToObject;
      CurveToVObjectFactoryDelegate = CreateCurveToVObject;
      CurveToYObjectFactoryDelegate = CreateCurveToYObject;
      DeviceNColorSpaceObjectFactoryDelegate = CreateDeviceNColorSpaceObject;
      DocTextFinderObjectFactoryDelegate = CreateDocTextFinderObject;
      DocTextFinderMatchObjectFactoryDelegate = CreateDocTextFinderMatchObject;
      DocTextFinderQuadInfoObjectFactoryDelegate = CreateDocTextFinderQuadInfoObject;
      // Document and RolledBackDocument get separate fields, separate Create methods and separate
      // registration calls. Changing one pair leaves the other untouched.
      DocumentObjectFactoryDelegate = CreateDocumentObject;
      DrawParamsObjectFactoryDelegate = CreateDrawParamsObject;
      ElementObjectFactoryDelegate = CreateElementObject;
      EncodingInfoObjectFactoryDelegate = CreateEncodingInfoObject;
      ExponentialFunctionObjectFactoryDelegate = CreateExponentialFunctionObject;
      ExtendedGraphicStateObjectFactoryDelegate = CreateExtendedGraphicStateObject;
      FileAttachmentObjectFactoryDelegate = CreateFileAttachmentObject;
      FileSpecificationObjectFactoryDelegate = CreateFileSpecificationObject;
      FlattenTransparencyParamsObjectFactoryDelegate = CreateFlattenTransparencyParamsObject;
      FontObjectFactoryDelegate = CreateFontObject;
      FormObjectFactoryDelegate = CreateFormObject;
      FreeTextAnnotationObjectFactoryDelegate = CreateFreeTextAnnotationObject;
      FunctionObjectFactoryDelegate = CreateFunctionObject;
      GoToActionObjectFactoryDelegate = CreateGoToActionObject;
      GraphicStateObjectFactoryDelegate = CreateGraphicStateObject;
      GroupObjectFactoryDelegate = CreateGroupObject;
      HighlightAnnotationObjectFactoryDelegate = CreateHighlightAnnotationObject;
      // The entries follow ordinal, case-sensitive ordering of the type names: capital letters
      // sort before lowercase ones. That is why ICCBasedColorSpace comes after HighlightAnnotation
      // and before Image ('C' sorts before 'm'), and OCREngine comes before OptionalContentConfig.
      ICCBasedColorSpaceObjectFactoryDelegate = CreateICCBasedColorSpaceObject;
      ImageObjectFactoryDelegate = CreateImageObject;
      ImageCollectionObjectFactoryDelegate = CreateImageCollectionObject;
      ImageDataObjectFactoryDelegate = CreateImageDataObject;
      ImageSaveParamsObjectFactoryDelegate = CreateImageSaveParamsObject;
      IndexedColorSpaceObjectFactoryDelegate = CreateIndexedColorSpaceObject;
      InkObjectFactoryDelegate = CreateInkObject;
      InkAnnotationObjectFactoryDelegate = CreateInkAnnotationObject;
      LabColorSpaceObjectFactoryDelegate = CreateLabColorSpaceObject;
      LanguageSettingObjectFactoryDelegate = CreateLanguageSettingObject;
      LaunchActionObjectFactoryDelegate = CreateLaunchActionObject;
      LibraryObjectFactoryDelegate = CreateLibraryObject;
      LineAnnotationObjectFactoryDelegate = CreateLineAnnotationObject;
      LineToObjectFactoryDelegate = CreateLineToObject;
      LinkAnnotationObjectFactoryDelegate = CreateLinkAnnotationObject;
      LogParamsObjectFactoryDelegate = CreateLogParamsObject;
      MatrixObjectFactoryDelegate = CreateMatrixObject;
      MoveToObjectFactoryDelegate = CreateMoveToObject;
      NameTreeObjectFactoryDelegate = CreateNameTreeObject;
      NamedColorSpaceObjectFactoryDelegate = CreateNamedColorSpaceObject;
      NamedFunctionObjectFactoryDelegate = CreateNamedFunctionObject;
      NumberTreeObjectFactoryDelegate = CreateNumberTreeObject;
      OCREngineObjectFactoryDelegate = CreateOCREngineObject;
      OCRParamsObjectFactoryDelegate = CreateOCRParamsObject;
      OptionalContentConfigObjectFactoryDelegate = CreateOptionalContentConfigObject;
      OptionalContentContextObjectFactoryDelegate = CreateOptionalContentContextObject;
      OptionalContentGroupObjectFactoryDelegate = CreateOptionalContentGroupObject;
      OptionalContentMembershipDictObjectFactoryDelegate = CreateOptionalContentMembershipDictObject;
      OptionalContentOrderArrayObjectFactoryDelegate = CreateOptionalContentOrderArrayObject;
      OptionalContentOrderLeafObjectFactoryDelegate = CreateOptionalContentOrderLeafObject;
      OptionalContentOrderNodeObjectFactoryDelegate = CreateOptionalContentOrderNodeObject;
      // Under the same ordinal rule, PDFAConvertParams sorts ahead of PDFArray because 'C' sorts
      // before 'r'. The run of PDF-prefixed names also ends before Page, since 'D' sorts before
      // 'a'. Use this rule when deciding where to insert a new name in the sorted part of the
      // list.
      PDFAConvertParamsObjectFactoryDelegate = CreatePDFAConvertParamsObject;
      PDFArrayObjectFactoryDelegate = CreatePDFArrayObject;
      PDFBooleanObjectFactoryDelegate = CreatePDFBooleanObject;
      PDFDictObjectFactoryDelegate = CreatePDFDictObject;
      PDFIntegerObjectFactoryDelegate = CreatePDFIntegerObject;
      PDFNameObjectFactoryDelegate = CreatePDFNameObject;
      PDFObjectObjectFactoryDelegate = CreatePDFObjectObject;
      PDFObjectEnumProcObjectFactoryDelegate = CreatePDFObjectEnumProcObject;
      PDFOptimizerObjectFactoryDelegate = CreatePDFOptimizerObject;
      PDFRealObjectFactoryDelegate = CreatePDFRealObject;
      PDFStreamObjectFactoryDelegate = CreatePDFStreamObject;
      PDFStringObjectFactoryDelegate = CreatePDFStringObject;
      PDFXConvertParamsObjectFactoryDelegate = CreatePDFXConvertParamsObject;
      // Page starts the names that continue with a lowercase letter after the shared 'P'. This is
      // why it follows PDFXConvertParams rather than coming before the PDF-prefixed entries.
      PageObjectFactoryDelegate = CreatePageObject;
      PageImageParamsObjectFactoryDelegate = CreatePageImageParamsObject;
      PageLabelObjectFactoryDelegate = CreatePageLabelObject;
      PaperSourceObjectFactoryDelegate = CreatePaperSourceObject;
      PathObjectFactoryDelegate = CreatePathObject;
      PatternObjectFactoryDelegate = CreatePatternObject;
      PointObjectFactoryDelegate = CreatePointObject;
      // PolyLineAnnotation comes before PolygonAnnotation because capital 'L' sorts before
      // lowercase 'g'. URIAction and UnderlineAnnotation further down are ordered by the same
      // rule.
      PolyLineAnnotationObjectFactoryDelegate = CreatePolyLineAnnotationObject;
      PolygonAnnotationObjectFactoryDelegate = CreatePolygonAnnotationObject;
      PostScriptObjectFactoryDelegate = CreatePostScriptObject;
      PostScriptCalculatorFunctionObjectFactoryDelegate = CreatePostScriptCalculatorFunctionObject;
      PrintCancelProcObjectFactoryDelegate = CreatePrintCancelProcObject;
      PrintParamsObjectFactoryDelegate = CreatePrintParamsObject;
      PrintProgressProcObjectFactoryDelegate = CreatePrintProgressProcObject;
      PrintUserParamsObjectFactoryDelegate = CreatePrintUserParamsObject;
      ProgressMonitorObjectFactoryDelegate = CreateProgressMonitorObject;
      QRColorObjectFactoryDelegate = CreateQRColorObject;
      QREncodeParamsObjectFactoryDelegate = CreateQREncodeParamsObject;
      QuadObjectFactoryDelegate = CreateQuadObject;
      RectObjectFactoryDelegate = CreateRectObject;
      RectSegmentObjectFactoryDelegate = CreateRectSegmentObject;
      RedactionObjectFactoryDelegate = CreateRedactionObject;
      RemoteDestinationObjectFactoryDelegate = CreateRemoteDestinationObject;
      RemoteGoToActionObjectFactoryDelegate = CreateRemoteGoToActionObject;
      RenderProgressProcObjectFactoryDelegate = CreateRenderProgressProcObject;
      ReportProcObjectFactoryDelegate = CreateReportProcObject;
      RolledBackDocumentObjectFactoryDelegate = CreateRolledBackDocumentObject;
      SegmentObjectFactoryDelegate = CreateSegmentObject;
      SeparationColorSpaceObjectFactoryDelegate = CreateSeparationColorSpaceObject;
      SeparationParamsObjectFactoryDelegate = CreateSeparationParamsObject;
      SeparationPlateObjectFactoryDelegate = CreateSeparationPlateObject;
      ShadingObjectFactoryDelegate = CreateShadingObject;
      ShadingPatternObjectFactoryDelegate = CreateShadingPatternObject;
      SignDocObjectFactoryDelegate = CreateSignDocObject;
      SquareAnnotationObjectFactoryDelegate = CreateSquareAnnotationObject;
      StructElementObjectFactoryDelegate = CreateStructElementObject;
      StructTreeRootObjectFactoryDelegate = CreateStructTreeRootObject;
      StyleObjectFactoryDelegate = CreateStyleObject;
      StyleTransitionObjectFactoryDelegate = CreateStyleTransitionObject;
      TextObjectFactoryDelegate = CreateTextObject;
      TextMarkupAnnotationObjectFactoryDelegate = CreateTextMarkupAnnotationObject;
      TextRunObjectFactoryDelegate = CreateTextRunObject;
      TextStateObjectFactoryDelegate = CreateTextStateObject;
      URIActionObjectFactoryDelegate = CreateURIActionObject;
      UnderlineAnnotationObjectFactoryDelegate = CreateUnderlineAnnotationObject;
      ViewDestinationObjectFactoryDelegate = CreateViewDestinationObject;
      WatermarkParamsObjectFactoryDelegate = CreateWatermarkParamsObject;
      WatermarkTextParamsObjectFactoryDelegate = CreateWatermarkTextParamsObject;
      WebConvertInfoObjectFactoryDelegate = CreateWebConvertInfoObject;
      WebToPDFConvertParamsObjectFactoryDelegate = CreateWebToPDFConvertParamsObject;
      WordObjectFactoryDelegate = CreateWordObject;
      WordFinderObjectFactoryDelegate = CreateWordFinderObject;
      WordProcObjectFactoryDelegate = CreateWordProcObject;
      XPSConvertParamsObjectFactoryDelegate = CreateXPSConvertParamsObject;
      // The last six assignments (FormsExtensionVersionRec, JavaStreamFile, OutputNozzle,
      // DocTextFinderConfig, PageRange and WordFinderConfig) fall outside the sorted run that ends
      // with XPSConvertParams. Nothing in this constructor depends on where an entry appears. What
      // matters is that each field is assigned here and registered once in the second pass.
      FormsExtensionVersionRecObjectFactoryDelegate = CreateFormsExtensionVersionRecObject;
      JavaStreamFileObjectFactoryDelegate = CreateJavaStreamFileObject;
      OutputNozzleObjectFactoryDelegate = CreateOutputNozzleObject;
      DocTextFinderConfigObjectFactoryDelegate = CreateDocTextFinderConfigObject;
      PageRangeObjectFactoryDelegate = CreatePageRangeObject;
      // This is the last assignment of the first pass. By this point every field read below has
      // been set from a method group, and such a conversion never yields null. The registration
      // calls therefore never receive a null delegate from this constructor. Moving any
      // registration above its assignment would pass the field's default value of null instead.
      WordFinderConfigObjectFactoryDelegate = CreateWordFinderConfigObject;

      // The second pass starts here. Each call passes a stored static field rather than writing
      // CreateBaseInputNozzleObject inline. An inline conversion would leave no managed reference
      // to the delegate once the call returned. If the callee keeps a native function pointer to
      // it, the garbage collector could reclaim the delegate while that pointer is still held.
      // Holding the delegate in a static field prevents that for the life of the type.
      SWIGRegisterBaseInputNozzleObjectFactoryCallback_PDFL(BaseInputNozzleObjectFactoryDelegate);
      SWIGRegisterBaseOutputNozzleObjectFactoryCallback_PDFL(BaseOutputNozzleObjectFactoryDelegate);
      SWIGRegisterActionObjectFactoryCallback_PDFL(ActionObjectFactoryDelegate);
      SWIGRegisterAnnotationObjectFactoryCallback_PDFL(AnnotationObjectFactoryDelegate);
      SWIGRegisterAxialShadingPatternObjectFactoryCallback_PDFL(AxialShadingPatternObjectFactoryDelegate);
      SWIGRegisterBookmarkObjectFactoryCallback_PDFL(BookmarkObjectFactoryDelegate);
      SWIGRegisterCalGrayColorSpaceObjectFactoryCallback_PDFL(CalGrayColorSpaceObjectFactoryDelegate);
      SWIGRegisterCalRGBColorSpaceObjectFactoryCallback_PDFL(CalRGBColorSpaceObjectFactoryDelegate);
      SWIGRegisterCancelProcObjectFactoryCallback_PDFL(CancelProcObjectFactoryDelegate);
      SWIGRegisterCircleAnnotationObjectFactoryCallback_PDFL(CircleAnnotationObjectFactoryDelegate);
      SWIGRegisterClipObjectFactoryCallback_PDFL(ClipObjectFactoryDelegate);
      SWIGRegisterClosePathObjectFactoryCallback_PDFL(ClosePathObjectFactoryDelegate);
      SWIGRegisterCollectionObjectFactoryCallback_PDFL(CollectionObjectFactoryDelegate);
      SWIGRegisterCollectionSchemaObjectFactoryCallback_PDFL(CollectionSchemaObjectFactoryDelegate);
      SWIGRegisterCollectionSchemaFieldObjectFactoryCallback_PDFL(CollectionSchemaFieldObjectFactoryDelegate);
      SWIGRegisterCollectionSortItemObjectFactoryCallback_PDFL(CollectionSortItemObjectFactoryDelegate);
      SWIGRegisterColorObjectFactoryCallback_PDFL(ColorObjectFactoryDelegate);
      SWIGRegisterColorConvertActionsObjectFactoryCallback_PDFL(ColorConvertActionsObjectFactoryDelegate);
      SWIGRegisterColorConvertParamsObjectFactoryCallback_PDFL(ColorConvertParamsObjectFactoryDelegate);
      SWIGRegisterColorSpaceObjectFactoryCallback_PDFL(ColorSpaceObjectFactoryDelegate);
      SWIGRegisterColorValueConverterObjectFactoryCallback_PDFL(ColorValueConverterObjectFactoryDelegate);
      SWIGRegisterContainerObjectFactoryCallback_PDFL(ContainerObjectFactoryDelegate);
      SWIGRegisterContentObjectFactoryCallback_PDFL(ContentObjectFactoryDelegate);
      SWIGRegisterCurveToObjectFactoryCallback_PDFL(CurveToObjectFactoryDelegate);
      SWIGRegisterCurveToVObjectFactoryCallback_PDFL(CurveToVObjectFactoryDelegate);
      SWIGRegisterCurveToYObjectFactoryCallback_PDFL(CurveToYObjectFactoryDelegate);
      SWIGRegisterDeviceNColorSpaceObjectFactoryCallback_PDFL(DeviceNColorSpaceObjectFactoryDelegate);
      SWIGRegisterDocTextFinderObjectFactoryCallback_PDFL(DocTextFinderObjectFactoryDelegate);
      SWIGRegisterDocTextFinderMatchObjectFactoryCallback_PDFL(DocTextFinderMatchObjectFactoryDelegate);
      SWIGRegisterDocTextFinderQuadInfoObjectFactoryCallback_PDFL(DocTextFinderQuadInfoObjectFactoryDelegate);
      // As an example trace through both passes, DocumentObjectFactoryDelegate was assigned
      // CreateDocumentObject in the first pass. It is now registered through its own
      // SWIGRegisterDocumentObjectFactoryCallback_PDFL call. No other field is passed to this
      // call, and this field is passed to no other call.
      SWIGRegisterDocumentObjectFactoryCallback_PDFL(DocumentObjectFactoryDelegate);
      SWIGRegisterDrawParamsObjectFactoryCallback_PDFL(DrawParamsObjectFactoryDelegate);
      SWIGRegisterElementObjectFactoryCallback_PDFL(ElementObjectFactoryDelegate);
      SWIGRegisterEncodingInfoObjectFactoryCallback_PDFL(EncodingInfoObjectFactoryDelegate);
      SWIGRegisterExponentialFunctionObjectFactoryCallback_PDFL(ExponentialFunctionObjectFactoryDelegate);
      SWIGRegisterExtendedGraphicStateObjectFactoryCallback_PDFL(ExtendedGraphicStateObjectFactoryDelegate);
      SWIGRegisterFileAttachmentObjectFactoryCallback_PDFL(FileAttachmentObjectFactoryDelegate);
      SWIGRegisterFileSpecificationObjectFactoryCallback_PDFL(FileSpecificationObjectFactoryDelegate);
      SWIGRegisterFlattenTransparencyParamsObjectFactoryCallback_PDFL(FlattenTransparencyParamsObjectFactoryDelegate);
      SWIGRegisterFontObjectFactoryCallback_PDFL(FontObjectFactoryDelegate);
      SWIGRegisterFormObjectFactoryCallback_PDFL(FormObjectFactoryDelegate);
      SWIGRegisterFreeTextAnnotationObjectFactoryCallback_PDFL(FreeTextAnnotationObjectFactoryDelegate);
      SWIGRegisterFunctionObjectFactoryCallback_PDFL(FunctionObjectFactoryDelegate);
      SWIGRegisterGoToActionObjectFactoryCallback_PDFL(GoToActionObjectFactoryDelegate);
      SWIGRegisterGraphicStateObjectFactoryCallback_PDFL(GraphicStateObjectFactoryDelegate);
      SWIGRegisterGroupObjectFactoryCallback_PDFL(GroupObjectFactoryDelegate);
      SWIGRegisterHighlightAnnotationObjectFactoryCallback_PDFL(HighlightAnnotationObjectFactoryDelegate);
      SWIGRegisterICCBasedColorSpaceObjectFactoryCallback_PDFL(ICCBasedColorSpaceObjectFactoryDelegate);
      SWIGRegisterImageObjectFactoryCallback_PDFL(ImageObjectFactoryDelegate);
      SWIGRegisterImageCollectionObjectFactoryCallback_PDFL(ImageCollectionObjectFactoryDelegate);
      SWIGRegisterImageDataObjectFactoryCallback_PDFL(ImageDataObjectFactoryDelegate);
      SWIGRegisterImageSaveParamsObjectFactoryCallback_PDFL(ImageSaveParamsObjectFactoryDelegate);
      SWIGRegisterIndexedColorSpaceObjectFactoryCallback_PDFL(IndexedColorSpaceObjectFactoryDelegate);
      SWIGRegisterInkObjectFactoryCallback_PDFL(InkObjectFactoryDelegate);
      SWIGRegisterInkAnnotationObjectFactoryCallback_PDFL(InkAnnotationObjectFactoryDelegate);
      SWIGRegisterLabColorSpaceObjectFactoryCallback_PDFL(LabColorSpaceObjectFactoryDelegate);
      SWIGRegisterLanguageSettingObjectFactoryCallback_PDFL(LanguageSettingObjectFactoryDelegate);
      SWIGRegisterLaunchActionObjectFactoryCallback_PDFL(LaunchActionObjectFactoryDelegate);
      SWIGRegisterLibraryObjectFactoryCallback_PDFL(LibraryObjectFactoryDelegate);
      SWIGRegisterLineAnnotationObjectFactoryCallback_PDFL(LineAnnotationObjectFactoryDelegate);
      SWIGRegisterLineToObjectFactoryCallback_PDFL(LineToObjectFactoryDelegate);
      SWIGRegisterLinkAnnotationObjectFactoryCallback_PDFL(LinkAnnotationObjectFactoryDelegate);
      SWIGRegisterLogParamsObjectFactoryCallback_PDFL(LogParamsObjectFactoryDelegate);
      SWIGRegisterMatrixObjectFactoryCallback_PDFL(MatrixObjectFactoryDelegate);
      SWIGRegisterMoveToObjectFactoryCallback_PDFL(MoveToObjectFactoryDelegate);
      SWIGRegisterNameTreeObjectFactoryCallback_PDFL(NameTreeObjectFactoryDelegate);
      SWIGRegisterNamedColorSpaceObjectFactoryCallback_PDFL(NamedColorSpaceObjectFactoryDelegate);
      SWIGRegisterNamedFunctionObjectFactoryCallback_PDFL(NamedFunctionObjectFactoryDelegate);
      SWIGRegisterNumberTreeObjectFactoryCallback_PDFL(NumberTreeObjectFactoryDelegate);
      SWIGRegisterOCREngineObjectFactoryCallback_PDFL(OCREngineObjectFactoryDelegate);
      SWIGRegisterOCRParamsObjectFactoryCallback_PDFL(OCRParamsObjectFactoryDelegate);
      SWIGRegisterOptionalContentConfigObjectFactoryCallback_PDFL(OptionalContentConfigObjectFactoryDelegate);
      SWIGRegisterOptionalContentContextObjectFactoryCallback_PDFL(OptionalContentContextObjectFactoryDelegate);
      SWIGRegisterOptionalContentGroupObjectFactoryCallback_PDFL(OptionalContentGroupObjectFactoryDelegate);
      SWIGRegisterOptionalContentMembershipDictObjectFactoryCallback_PDFL(OptionalContentMembershipDictObjectFactoryDelegate);
      SWIGRegisterOptionalContentOrderArrayObjectFactoryCallback_PDFL(OptionalContentOrderArrayObjectFactoryDelegate);
      SWIGRegisterOptionalContentOrderLeafObjectFactoryCallback_PDFL(OptionalContentOrderLeafObjectFactoryDelegate);
      SWIGRegisterOptionalContentOrderNodeObjectFactoryCallback_PDFL(OptionalContentOrderNodeObjectFactoryDelegate);
      SWIGRegisterPDFAConvertParamsObjectFactoryCallback_PDFL(PDFAConvertParamsObjectFactoryDelegate);
      SWIGRegisterPDFArrayObjectFactoryCallback_PDFL(PDFArrayObjectFactoryDelegate);
      SWIGRegisterPDFBooleanObjectFactoryCallback_PDFL(PDFBooleanObjectFactoryDelegate);
      SWIGRegisterPDFDictObjectFactoryCallback_PDFL(PDFDictObjectFactoryDelegate);
      SWIGRegisterPDFIntegerObjectFactoryCallback_PDFL(PDFIntegerObjectFactoryDelegate);
      SWIGRegisterPDFNameObjectFactoryCallback_PDFL(PDFNameObjectFactoryDelegate);
      // PDFObject and PDFObjectEnumProc share a name prefix but are registered separately, each
      // with its own delegate. Renaming or removing one of them requires changing its assignment,
      // its registration and its Create method together.
      SWIGRegisterPDFObjectObjectFactoryCallback_PDFL(PDFObjectObjectFactoryDelegate);
      SWIGRegisterPDFObjectEnumProcObjectFactoryCallback_PDFL(PDFObjectEnumProcObjectFactoryDelegate);
      SWIGRegisterPDFOptimizerObjectFactoryCallback_PDFL(PDFOptimizerObjectFactoryDelegate);
      SWIGRegisterPDFRealObjectFactoryCallback_PDFL(PDFRealObjectFactoryDelegate);
      SWIGRegisterPDFStreamObjectFactoryCallback_PDFL(PDFStreamObjectFactoryDelegate);
      SWIGRegisterPDFStringObjectFactoryCallback_PDFL(PDFStringObjectFactoryDelegate);
      SWIGRegisterPDFXConvertParamsObjectFactoryCallback_PDFL(PDFXConvertParamsObjectFactoryDelegate);
      SWIGRegisterPageObjectFactoryCallback_PDFL(PageObjectFactoryDelegate);
      SWIGRegisterPageImageParamsObjectFactoryCallback_PDFL(PageImageParamsObjectFactoryDelegate);
      SWIGRegisterPageLabelObjectFactoryCallback_PDFL(PageLabelObjectFactoryDelegate);
      SWIGRegisterPaperSourceObjectFactoryCallback_PDFL(PaperSourceObjectFactoryDelegate);
      SWIGRegisterPathObjectFactoryCallback_PDFL(PathObjectFactoryDelegate);
      SWIGRegisterPatternObjectFactoryCallback_PDFL(PatternObjectFactoryDelegate);
      SWIGRegisterPointObjectFactoryCallback_PDFL(PointObjectFactoryDelegate);
      SWIGRegisterPolyLineAnnotationObjectFactoryCallback_PDFL(PolyLineAnnotationObjectFactoryDelegate);
      SWIGRegisterPolygonAnnotationObjectFactoryCallback_PDFL(PolygonAnnotationObjectFactoryDelegate);
      SWIGRegisterPostScriptObjectFactoryCallback_PDFL(PostScriptObjectFactoryDelegate);
      SWIGRegisterPostScriptCalculatorFunctionObjectFactoryCallback_PDFL(PostScriptCalculatorFunctionObjectFactoryDelegate);
      SWIGRegisterPrintCancelProcObjectFactoryCallback_PDFL(PrintCancelProcObjectFactoryDelegate);
      SWIGRegisterPrintParamsObjectFactoryCallback_PDFL(PrintParamsObjectFactoryDelegate);
      SWIGRegisterPrintProgressProcObjectFactoryCallback_PDFL(PrintProgressProcObjectFactoryDelegate);
      SWIGRegisterPrintUserParamsObjectFactoryCallback_PDFL(PrintUserParamsObjectFactoryDelegate);
      SWIGRegisterProgressMonitorObjectFactoryCallback_PDFL(ProgressMonitorObjectFactoryDelegate);
      SWIGRegisterQRColorObjectFactoryCallback_PDFL(QRColorObjectFactoryDelegate);
      SWIGRegisterQREncodeParamsObjectFactoryCallback_PDFL(QREncodeParamsObjectFactoryDelegate);
      SWIGRegisterQuadObjectFactoryCallback_PDFL(QuadObjectFactoryDelegate);
      SWIGRegisterRectObjectFactoryCallback_PDFL(RectObjectFactoryDelegate);
      SWIGRegisterRectSegmentObjectFactoryCallback_PDFL(RectSegmentObjectFactoryDelegate);
      SWIGRegisterRedactionObjectFactoryCallback_PDFL(RedactionObjectFactoryDelegate);
      SWIGRegisterRemoteDestinationObjectFactoryCallback_PDFL(RemoteDestinationObjectFactoryDelegate);
      SWIGRegisterRemoteGoToActionObjectFactoryCallback_PDFL(RemoteGoToActionObjectFactoryDelegate);
      SWIGRegisterRenderProgressProcObjectFactoryCallback_PDFL(RenderProgressProcObjectFactoryDelegate);
      SWIGRegisterReportProcObjectFactoryCallback_PDFL(ReportProcObjectFactoryDelegate);
      // RolledBackDocument is registered independently of Document, mirroring the separate
      // assignment in the first pass.
      SWIGRegisterRolledBackDocumentObjectFactoryCallback_PDFL(RolledBackDocumentObjectFactoryDelegate);
      SWIGRegisterSegmentObjectFactoryCallback_PDFL(SegmentObjectFactoryDelegate);
      SWIGRegisterSeparationColorSpaceObjectFactoryCallback_PDFL(SeparationColorSpaceObjectFactoryDelegate);
      SWIGRegisterSeparationParamsObjectFactoryCallback_PDFL(SeparationParamsObjectFactoryDelegate);
      SWIGRegisterSeparationPlateObjectFactoryCallback_PDFL(SeparationPlateObjectFactoryDelegate);
      SWIGRegisterShadingObjectFactoryCallback_PDFL(ShadingObjectFactoryDelegate);
      SWIGRegisterShadingPatternObjectFactoryCallback_PDFL(ShadingPatternObjectFactoryDelegate);
      SWIGRegisterSignDocObjectFactoryCallback_PDFL(SignDocObjectFactoryDelegate);
      SWIGRegisterSquareAnnotationObjectFactoryCallback_PDFL(SquareAnnotationObjectFactoryDelegate);
      SWIGRegisterStructElementObjectFactoryCallback_PDFL(StructElementObjectFactoryDelegate);
      SWIGRegisterStructTreeRootObjectFactoryCallback_PDFL(StructTreeRootObjectFactoryDelegate);
      SWIGRegisterStyleObjectFactoryCallback_PDFL(StyleObjectFactoryDelegate);
      SWIGRegisterStyleTransitionObjectFactoryCallback_PDFL(StyleTransitionObjectFactoryDelegate);
      SWIGRegisterTextObjectFactoryCallback_PDFL(TextObjectFactoryDelegate);
      SWIGRegisterTextMarkupAnnotationObjectFactoryCallback_PDFL(TextMarkupAnnotationObjectFactoryDelegate);
      SWIGRegisterTextRunObjectFactoryCallback_PDFL(TextRunObjectFactoryDelegate);
      SWIGRegisterTextStateObjectFactoryCallback_PDFL(TextStateObjectFactoryDelegate);
      SWIGRegisterURIActionObjectFactoryCallback_PDFL(URIActionObjectFactoryDelegate);
      SWIGRegisterUnderlineAnnotationObjectFactoryCallback_PDFL(UnderlineAnnotationObjectFactoryDelegate);
      SWIGRegisterViewDestinationObjectFactoryCallback_PDFL(ViewDestinationObjectFactoryDelegate);
      SWIGRegisterWatermarkParamsObjectFactoryCallback_PDFL(WatermarkParamsObjectFactoryDelegate);
      SWIGRegisterWatermarkTextParamsObjectFactoryCallback_PDFL(WatermarkTextParamsObjectFactoryDelegate);
      SWIGRegisterWebConvertInfoObjectFactoryCallback_PDFL(WebConvertInfoObjectFactoryDelegate);
      SWIGRegisterWebToPDFConvertParamsObjectFactoryCallback_PDFL(WebToPDFConvertParamsObjectFactoryDelegate);
      SWIGRegisterWordObjectFactoryCallback_PDFL(WordObjectFactoryDelegate);
      SWIGRegisterWordFinderObjectFactoryCallback_PDFL(WordFinderObjectFactoryDelegate);
      SWIGRegisterWordProcObjectFactoryCallback_PDFL(WordProcObjectFactoryDelegate);
      SWIGRegisterXPSConvertParamsObjectFactoryCallback_PDFL(XPSConvertParamsObjectFactoryDelegate);
      // The six trailing entries are registered in the same relative order in which they were
      // assigned. This keeps the two passes line-for-line aligned, which makes it easy to see that
      // each assigned field is also registered.
      SWIGRegisterFormsExtensionVersionRecObjectFactoryCallback_PDFL(FormsExtensionVersionRecObjectFactoryDelegate);
      SWIGRegisterJavaStreamFileObjectFactoryCallback_PDFL(JavaStreamFileObjectFactoryDelegate);
      SWIGRegisterOutputNozzleObjectFactoryCallback_PDFL(OutputNozzleObjectFactoryDelegate);
      SWIGRegisterDocTextFinderConfigObjectFactoryCallback_PDFL(DocTextFinderConfigObjectFactoryDelegate);
      SWIGRegisterPageRangeObjectFactoryCallback_PDFL(PageRangeObjectFactoryDelegate);
      // This is the final registration. When it returns, the static constructor completes and the
      // type counts as initialized. If any earlier registration call throws, this call and the
      // other remaining ones never run, and the type stays in its failed-initialization state.
      SWIGRegisterWordFinderConfigObjectFactoryCallback_PDFL(WordFinderConfigObjectFactoryDelegate);
    }
  }
}
}
