/*
 * Turns a native object handle into a managed object of one specific type and parks it in the
 * shared static slot pendingObject instead of returning it. Each method takes the raw pointer and
 * an ownership flag and builds one object through that type's (IntPtr, bool) constructor. It then
 * stores the object, overwriting whatever the slot held before. Because every method returns void,
 * the result travels only through that slot, so whoever triggers a call must read pendingObject
 * before the next call runs. The methods are private, so nothing outside the nested class can call
 * them by name.
 */
using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

internal partial class PDFLPINVOKE {

  public partial class SWIGObjectFactory {
    /// <summary>
    /// MarshalAs(UnmanagedType.I1) makes the flag a one-byte value when the call is marshaled: byte
    /// 0 arrives as false, and any nonzero byte, such as 1, arrives as true. Default bool
    /// marshaling would use four bytes, so a one-byte flag from the other side would be misread. A
    /// direct managed call involves no marshaling and ignores the attribute.
    /// </summary>
    private static void CreateBaseInputNozzleObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // obj is forwarded without an IntPtr.Zero check, and owned is passed on without being read.
      // How a zero handle or either flag value is treated therefore rests entirely with the
      // BaseInputNozzle constructor.
      pendingObject = new BaseInputNozzle(obj, owned);
    }
    /// <summary>
    /// Every method here has this same signature, so one delegate shape taking (IntPtr, bool) and
    /// returning void fits all of them.
    /// </summary>
    private static void CreateBaseOutputNozzleObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // The enclosing class is public but nested in the internal PDFLPINVOKE, so its effective
      // accessibility is internal and code outside this assembly cannot reach it.
      pendingObject = new BaseOutputNozzle(obj, owned);
    }
    /// <summary>
    /// using System also brings in System.Action, but names declared in the enclosing classes and
    /// namespaces are searched first. Since a delegate such as System.Action cannot be created from
    /// (IntPtr, bool), this binds to the Action declared closer in scope.
    /// </summary>
    private static void CreateActionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Nothing here inspects obj, so the managed type is fixed by which Create method runs.
      // Choosing between Action, GoToAction, LaunchAction or RemoteGoToAction for a given handle
      // is up to the caller.
      pendingObject = new Action(obj, owned);
    }
    /// <summary>
    /// Worked case: CreateAnnotationObject(h, true) sets pendingObject to a new Annotation made
    /// from h and true. If CreateAxialShadingPatternObject(g, false) runs before anyone reads the
    /// slot, the Annotation is replaced and, unless referenced elsewhere, lost.
    /// </summary>
    private static void CreateAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Annotation(obj, owned);
    }
    private static void CreateAxialShadingPatternObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // One slot accepts BaseInputNozzle, Action, AxialShadingPattern and every other type built
      // here. Its declared type must therefore be one they all convert to implicitly, and a reader
      // has to cast back to the type it expects.
      pendingObject = new AxialShadingPattern(obj, owned);
    }
    private static void CreateBookmarkObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // pendingObject is static, so all threads share one slot. A call on one thread can overwrite
      // another thread's result before it is read, unless callers serialize each create-then-read
      // sequence.
      pendingObject = new Bookmark(obj, owned);
    }
    private static void CreateCalGrayColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // If the CalGrayColorSpace constructor throws, the assignment never runs and pendingObject
      // keeps its previous value. A reader that ignores the exception would then pick up an older,
      // unrelated object.
      pendingObject = new CalGrayColorSpace(obj, owned);
    }
    private static void CreateCalRGBColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Each call runs new, and no handle-to-object lookup exists. Calling
      // CreateCalRGBColorSpaceObject twice with the same obj yields two distinct CalRGBColorSpace
      // instances over one handle.
      pendingObject = new CalRGBColorSpace(obj, owned);
    }
    private static void CreateCancelProcObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new CancelProc(obj, owned);
    }
    private static void CreateCircleAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // CircleAnnotation has its own method beside the plain Annotation one. Nothing checks that
      // the handle suits the chosen type, so a mismatch goes straight to the constructor.
      pendingObject = new CircleAnnotation(obj, owned);
    }
    private static void CreateClipObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // No method here depends on another or on any earlier call, so they can run in any order.
      // The only sequencing rule is that each result is read before the next call replaces it.
      pendingObject = new Clip(obj, owned);
    }
    private static void CreateClosePathObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Because pendingObject is a static reference, the object stored here stays reachable, and
      // so is not garbage collected, until a later call or other code overwrites the slot.
      pendingObject = new ClosePath(obj, owned);
    }
    private static void CreateCollectionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Collection(obj, owned);
    }
    private static void CreateCollectionSchemaObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new CollectionSchema(obj, owned);
    }
    private static void CreateCollectionSchemaFieldObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new CollectionSchemaField(obj, owned);
    }
    private static void CreateCollectionSortItemObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new CollectionSortItem(obj, owned);
    }
    private static void CreateColorObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Worked case with a false flag: CreateColorObject(h, false) leaves pendingObject as a Color
      // made from h and false. What false means for the handle is settled by the Color
      // constructor, not here.
      pendingObject = new Color(obj, owned);
    }
    private static void CreateColorConvertActionsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ColorConvertActions(obj, owned);
    }
    private static void CreateColorConvertParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ColorConvertParams(obj, owned);
    }
    private static void CreateColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ColorSpace(obj, owned);
    }
    private static void CreateColorValueConverterObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ColorValueConverter(obj, owned);
    }
    private static void CreateContainerObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Container(obj, owned);
    }
    private static void CreateContentObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Content(obj, owned);
    }
    private static void CreateCurveToObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new CurveTo(obj, owned);
    }
    private static void CreateCurveToVObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // CurveTo, CurveToV and CurveToY are three types with three methods, as are ClosePath,
      // LineTo, MoveTo and RectSegment. The method chosen, not obj, fixes which one comes back.
      pendingObject = new CurveToV(obj, owned);
    }
    private static void CreateCurveToYObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new CurveToY(obj, owned);
    }
    private static void CreateDeviceNColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new DeviceNColorSpace(obj, owned);
    }
    private static void CreateDocTextFinderObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // A DocTextFinderMatch or DocTextFinderQuadInfo is built by its own call from its own
      // handle. Nothing in the DocTextFinder method produces them.
      pendingObject = new DocTextFinder(obj, owned);
    }
    private static void CreateDocTextFinderMatchObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new DocTextFinderMatch(obj, owned);
    }
    private static void CreateDocTextFinderQuadInfoObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new DocTextFinderQuadInfo(obj, owned);
    }
    /// <summary>
    /// Document and RolledBackDocument have distinct methods. Handing a handle to the wrong one
    /// still runs here, since both accept any IntPtr.
    /// </summary>
    private static void CreateDocumentObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Document(obj, owned);
    }
    private static void CreateDrawParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new DrawParams(obj, owned);
    }
    private static void CreateElementObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Element(obj, owned);
    }
    private static void CreateEncodingInfoObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new EncodingInfo(obj, owned);
    }
    private static void CreateExponentialFunctionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // ExponentialFunction, Function, NamedFunction and PostScriptCalculatorFunction each have
      // their own entry point, so getting a specific function type requires calling that type's
      // method.
      pendingObject = new ExponentialFunction(obj, owned);
    }
    private static void CreateExtendedGraphicStateObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ExtendedGraphicState(obj, owned);
    }
    private static void CreateFileAttachmentObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new FileAttachment(obj, owned);
    }
    private static void CreateFileSpecificationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new FileSpecification(obj, owned);
    }
    private static void CreateFlattenTransparencyParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new FlattenTransparencyParams(obj, owned);
    }
    private static void CreateFontObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Font binds without ambiguity because neither imported namespace, System or
      // System.Runtime.InteropServices, declares a type named Font.
      pendingObject = new Font(obj, owned);
    }
    private static void CreateFormObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Form(obj, owned);
    }
    private static void CreateFreeTextAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new FreeTextAnnotation(obj, owned);
    }
    private static void CreateFunctionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Function(obj, owned);
    }
    private static void CreateGoToActionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new GoToAction(obj, owned);
    }
    private static void CreateGraphicStateObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new GraphicState(obj, owned);
    }
    private static void CreateGroupObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Group(obj, owned);
    }
    private static void CreateHighlightAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new HighlightAnnotation(obj, owned);
    }
    private static void CreateICCBasedColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ICCBasedColorSpace(obj, owned);
    }
    private static void CreateImageObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Only obj and owned are passed. Any further setup an Image needs, beyond what its
      // constructor does with those two values, must happen after the caller takes it from
      // pendingObject.
      pendingObject = new Image(obj, owned);
    }
    private static void CreateImageCollectionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ImageCollection(obj, owned);
    }
    private static void CreateImageDataObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ImageData(obj, owned);
    }
    private static void CreateImageSaveParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ImageSaveParams(obj, owned);
    }
    private static void CreateIndexedColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new IndexedColorSpace(obj, owned);
    }
    private static void CreateInkObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Ink(obj, owned);
    }
    private static void CreateInkAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new InkAnnotation(obj, owned);
    }
    private static void CreateLabColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LabColorSpace(obj, owned);
    }
    private static void CreateLanguageSettingObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LanguageSetting(obj, owned);
    }
    private static void CreateLaunchActionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LaunchAction(obj, owned);
    }
    /// <summary>
    /// Library is created like every other type here. This method neither checks nor changes any
    /// shared state beyond pendingObject, before or after the constructor runs.
    /// </summary>
    private static void CreateLibraryObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Library(obj, owned);
    }
    private static void CreateLineAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LineAnnotation(obj, owned);
    }
    private static void CreateLineToObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LineTo(obj, owned);
    }
    private static void CreateLinkAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LinkAnnotation(obj, owned);
    }
    private static void CreateLogParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new LogParams(obj, owned);
    }
    private static void CreateMatrixObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Matrix, like Point, Quad and Rect, is built from an existing handle rather than from
      // coordinates; no numeric values reach these constructors.
      pendingObject = new Matrix(obj, owned);
    }
    private static void CreateMoveToObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new MoveTo(obj, owned);
    }
    private static void CreateNameTreeObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new NameTree(obj, owned);
    }
    private static void CreateNamedColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new NamedColorSpace(obj, owned);
    }
    private static void CreateNamedFunctionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new NamedFunction(obj, owned);
    }
    private static void CreateNumberTreeObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new NumberTree(obj, owned);
    }
    private static void CreateOCREngineObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OCREngine(obj, owned);
    }
    private static void CreateOCRParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OCRParams(obj, owned);
    }
    private static void CreateOptionalContentConfigObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentConfig(obj, owned);
    }
    private static void CreateOptionalContentContextObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentContext(obj, owned);
    }
    private static void CreateOptionalContentGroupObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentGroup(obj, owned);
    }
    private static void CreateOptionalContentMembershipDictObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentMembershipDict(obj, owned);
    }
    private static void CreateOptionalContentOrderArrayObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentOrderArray(obj, owned);
    }
    private static void CreateOptionalContentOrderLeafObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentOrderLeaf(obj, owned);
    }
    private static void CreateOptionalContentOrderNodeObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new OptionalContentOrderNode(obj, owned);
    }
    private static void CreatePDFAConvertParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFAConvertParams(obj, owned);
    }
    private static void CreatePDFArrayObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // PDFArray, PDFBoolean, PDFDict, PDFInteger, PDFName, PDFReal, PDFStream and PDFString each
      // have a method alongside the general PDFObject one. A caller that knows a handle's kind can
      // build the specific type directly.
      pendingObject = new PDFArray(obj, owned);
    }
    private static void CreatePDFBooleanObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFBoolean(obj, owned);
    }
    private static void CreatePDFDictObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFDict(obj, owned);
    }
    private static void CreatePDFIntegerObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFInteger(obj, owned);
    }
    private static void CreatePDFNameObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFName(obj, owned);
    }
    /// <summary>
    /// Names are Create, then the type name, then Object, so the method for PDFObject is
    /// CreatePDFObjectObject; the repeated word is the pattern, not a second type.
    /// </summary>
    private static void CreatePDFObjectObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFObject(obj, owned);
    }
    private static void CreatePDFObjectEnumProcObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFObjectEnumProc(obj, owned);
    }
    private static void CreatePDFOptimizerObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFOptimizer(obj, owned);
    }
    private static void CreatePDFRealObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFReal(obj, owned);
    }
    private static void CreatePDFStreamObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFStream(obj, owned);
    }
    private static void CreatePDFStringObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFString(obj, owned);
    }
    private static void CreatePDFXConvertParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PDFXConvertParams(obj, owned);
    }
    private static void CreatePageObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // For example, CreatePageObject(p, false) followed at once by a read gives a Page built from
      // p and false. If CreatePageImageParamsObject ran in between, the reader would get a
      // PageImageParams and never see the Page.
      pendingObject = new Page(obj, owned);
    }
    private static void CreatePageImageParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PageImageParams(obj, owned);
    }
    private static void CreatePageLabelObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PageLabel(obj, owned);
    }
    private static void CreatePaperSourceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PaperSource(obj, owned);
    }
    private static void CreatePathObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Path(obj, owned);
    }
    private static void CreatePatternObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Pattern(obj, owned);
    }
    private static void CreatePointObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Point(obj, owned);
    }
    private static void CreatePolyLineAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PolyLineAnnotation(obj, owned);
    }
    private static void CreatePolygonAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PolygonAnnotation(obj, owned);
    }
    private static void CreatePostScriptObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PostScript(obj, owned);
    }
    private static void CreatePostScriptCalculatorFunctionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PostScriptCalculatorFunction(obj, owned);
    }
    private static void CreatePrintCancelProcObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PrintCancelProc(obj, owned);
    }
    private static void CreatePrintParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PrintParams(obj, owned);
    }
    private static void CreatePrintProgressProcObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PrintProgressProc(obj, owned);
    }
    private static void CreatePrintUserParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new PrintUserParams(obj, owned);
    }
    private static void CreateProgressMonitorObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ProgressMonitor(obj, owned);
    }
    private static void CreateQRColorObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new QRColor(obj, owned);
    }
    private static void CreateQREncodeParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new QREncodeParams(obj, owned);
    }
    private static void CreateQuadObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Quad(obj, owned);
    }
    private static void CreateRectObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // CreateRectObject yields a Rect even for a handle the caller meant as a RectSegment,
      // because obj is never examined.
      pendingObject = new Rect(obj, owned);
    }
    private static void CreateRectSegmentObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new RectSegment(obj, owned);
    }
    private static void CreateRedactionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Redaction(obj, owned);
    }
    private static void CreateRemoteDestinationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new RemoteDestination(obj, owned);
    }
    private static void CreateRemoteGoToActionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new RemoteGoToAction(obj, owned);
    }
    private static void CreateRenderProgressProcObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new RenderProgressProc(obj, owned);
    }
    private static void CreateReportProcObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ReportProc(obj, owned);
    }
    private static void CreateRolledBackDocumentObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new RolledBackDocument(obj, owned);
    }
    private static void CreateSegmentObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Segment(obj, owned);
    }
    private static void CreateSeparationColorSpaceObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new SeparationColorSpace(obj, owned);
    }
    private static void CreateSeparationParamsObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new SeparationParams(obj, owned);
    }
    private static void CreateSeparationPlateObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new SeparationPlate(obj, owned);
    }
    private static void CreateShadingObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Shading, ShadingPattern and AxialShadingPattern are reached through separate methods.
      // Building one never yields another, whatever obj refers to.
      pendingObject = new Shading(obj, owned);
    }
    private static void CreateShadingPatternObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new ShadingPattern(obj, owned);
    }
    private static void CreateSignDocObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new SignDoc(obj, owned);
    }
    private static void CreateSquareAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new SquareAnnotation(obj, owned);
    }
    private static void CreateStructElementObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new StructElement(obj, owned);
    }
    private static void CreateStructTreeRootObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new StructTreeRoot(obj, owned);
    }
    private static void CreateStyleObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new Style(obj, owned);
    }
    private static void CreateStyleTransitionObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      pendingObject = new StyleTransition(obj, owned);
    }
    private static void CreateTextObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // Text here must be a type: using System does not make the namespace System.Text available
      // under the simple name Text, because such a directive imports types only.
      pendingObject = new Text(obj, owned);
    }
    private static void CreateTextMarkupAnnotationObject(IntPtr obj, [MarshalAs(UnmanagedType.I1)] bool owned) {
      // TextMarkupAnnotation is built the same way as HighlightAnnotation and the other annotation
      // types above. The caller of this method receives nothing directly and must read the new
      // object from pendingObject.
      pendingObject = new TextMarkupAnnotation(obj, owned);
    }
  }
}

}
