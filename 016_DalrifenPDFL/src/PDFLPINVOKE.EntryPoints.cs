using System;
using System.Runtime.InteropServices;

namespace Dalrifen.PDFL {

internal partial class PDFLPINVOKE {

  /// <summary>
  /// Runs the exception helper's and the object factories' registrations before the first entry
  /// point is called: a native constructor hands its object to a factory before the wrapper reads
  /// it back.
  /// </summary>
  static PDFLPINVOKE() {
    global::System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(SWIGObjectFactory).TypeHandle);
  }

  /// <summary>
  /// An error that the native side raised during the last call on this thread, thrown by the
  /// wrapper once the call has returned.
  /// </summary>
  public class SWIGPendingException {
    [global::System.ThreadStatic]
    private static global::System.Exception pendingException = null;

    public static bool Pending {
      get {
        return pendingException != null;
      }
    }

    public static void Set(global::System.Exception e) {
      if (pendingException != null)
        throw new global::System.ApplicationException("FATAL: An earlier pending exception from unmanaged code is missing and not retrieved (" + pendingException.ToString() + ")", e);
      pendingException = e;
    }

    public static global::System.Exception Retrieve() {
      global::System.Exception e = pendingException;
      pendingException = null;
      return e;
    }
  }

  /// <summary>
  /// Gives the native library the callback through which it reports a LibraryException.
  /// </summary>
  protected class SWIGExceptionHelper {
    public delegate void LibraryExceptionDelegate(int errorCode, [global::System.Runtime.InteropServices.MarshalAs(global::System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string message);

    static LibraryExceptionDelegate libraryDelegate = new LibraryExceptionDelegate(SetPendingLibraryException);

    [global::System.Runtime.InteropServices.DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGRegisterLibraryExceptionCallback_PDFL")]
    public static extern void SWIGRegisterLibraryExceptionCallback_PDFL(LibraryExceptionDelegate libraryDelegate);

    static void SetPendingLibraryException(int errorCode, string message) {
      SWIGPendingException.Set(new LibraryException(errorCode, message));
    }

    static SWIGExceptionHelper() {
      SWIGRegisterLibraryExceptionCallback_PDFL(libraryDelegate);
    }
  }

  protected static SWIGExceptionHelper swigExceptionHelper = new SWIGExceptionHelper();

  /// <summary>
  /// Keeps the wrapper of the last value handed back to a native callback on this thread reachable,
  /// so its native object outlives the callback's return.
  /// </summary>
  [global::System.ThreadStatic]
  private static object returnedValue;

  internal static global::System.Runtime.InteropServices.HandleRef referenceReturnedValue(global::System.Runtime.InteropServices.HandleRef value) {
    returnedValue = value.Wrapper;
    return value;
  }

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Action_PDFDict_get")]
  public static extern void Action_PDFDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Action_Subtype_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Action_Subtype_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Annotation_GenerateAppearance")]
  public static extern void Annotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="AxialShadingPattern_SWIGUpcast")]
  public static extern IntPtr AxialShadingPattern_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ByteVector_Add")]
  public static extern void ByteVector_Add(HandleRef jarg1, byte jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ByteVector_Base_get")]
  public static extern IntPtr ByteVector_Base_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ByteVector_Count_get")]
  public static extern int ByteVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_Call")]
  public static extern void CDotNetStreamFile_Call(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_CallSwigExplicitCDotNetStreamFile")]
  public static extern void CDotNetStreamFile_CallSwigExplicitCDotNetStreamFile(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_DisposeChildren")]
  public static extern void CDotNetStreamFile_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_director_connect")]
  public static extern void CDotNetStreamFile_director_connect(HandleRef jarg1, CDotNetStreamFile.SwigDelegateCDotNetStreamFile_0 jarg2, CDotNetStreamFile.SwigDelegateCDotNetStreamFile_1 jarg3, CDotNetStreamFile.SwigDelegateCDotNetStreamFile_2 jarg4, CDotNetStreamFile.SwigDelegateCDotNetStreamFile_3 jarg5, CDotNetStreamFile.SwigDelegateCDotNetStreamFile_4 jarg6, CDotNetStreamFile.SwigDelegateCDotNetStreamFile_5 jarg7);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_endOfFile")]
  public static extern ulong CDotNetStreamFile_endOfFile(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_endOfFileSwigExplicitCDotNetStreamFile")]
  public static extern ulong CDotNetStreamFile_endOfFileSwigExplicitCDotNetStreamFile(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_position")]
  public static extern ulong CDotNetStreamFile_position(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_positionSwigExplicitCDotNetStreamFile")]
  public static extern ulong CDotNetStreamFile_positionSwigExplicitCDotNetStreamFile(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_read")]
  public static extern IntPtr CDotNetStreamFile_read(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_readSwigExplicitCDotNetStreamFile")]
  public static extern IntPtr CDotNetStreamFile_readSwigExplicitCDotNetStreamFile(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_seek")]
  public static extern void CDotNetStreamFile_seek(HandleRef jarg1, ulong jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_seekSwigExplicitCDotNetStreamFile")]
  public static extern void CDotNetStreamFile_seekSwigExplicitCDotNetStreamFile(HandleRef jarg1, ulong jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_write")]
  public static extern void CDotNetStreamFile_write(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CDotNetStreamFile_writeSwigExplicitCDotNetStreamFile")]
  public static extern void CDotNetStreamFile_writeSwigExplicitCDotNetStreamFile(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CalGrayColorSpace_SWIGUpcast")]
  public static extern IntPtr CalGrayColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CalRGBColorSpace_SWIGUpcast")]
  public static extern IntPtr CalRGBColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_BorderStyleDashPattern_get")]
  public static extern IntPtr CircleAnnotation_BorderStyleDashPattern_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_BorderStyleDashPattern_set")]
  public static extern void CircleAnnotation_BorderStyleDashPattern_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_BorderStyleWidth_get")]
  public static extern double CircleAnnotation_BorderStyleWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_BorderStyleWidth_set")]
  public static extern void CircleAnnotation_BorderStyleWidth_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_BorderStyle_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string CircleAnnotation_BorderStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_BorderStyle_set")]
  public static extern void CircleAnnotation_BorderStyle_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_DisposeChildren")]
  public static extern void CircleAnnotation_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_GenerateAppearance")]
  public static extern void CircleAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CircleAnnotation_SWIGUpcast")]
  public static extern IntPtr CircleAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_AddElement__SWIG_0")]
  public static extern void Clip_AddElement__SWIG_0(HandleRef jarg1, HandleRef jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_AddElement__SWIG_1")]
  public static extern void Clip_AddElement__SWIG_1(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_Clone")]
  public static extern void Clip_Clone(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_DisposeChildren")]
  public static extern void Clip_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_GetElement")]
  public static extern void Clip_GetElement(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_NumElements")]
  public static extern int Clip_NumElements(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_RemoveElements__SWIG_0")]
  public static extern void Clip_RemoveElements__SWIG_0(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_RemoveElements__SWIG_1")]
  public static extern void Clip_RemoveElements__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Clip_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Clip_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ClosePath_DisposeChildren")]
  public static extern void ClosePath_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ClosePath_SWIGUpcast")]
  public static extern IntPtr ClosePath_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ClosePath_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ClosePath_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSchema_AddField")]
  public static extern void CollectionSchema_AddField(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSchema_DisposeChildren")]
  public static extern void CollectionSchema_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSchema_FieldsNumber_get")]
  public static extern int CollectionSchema_FieldsNumber_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSchema_GetField__SWIG_0")]
  public static extern void CollectionSchema_GetField__SWIG_0(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSchema_GetField__SWIG_1")]
  public static extern void CollectionSchema_GetField__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSchema_RemoveField")]
  public static extern void CollectionSchema_RemoveField(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSortItemPtrVector_Add")]
  public static extern void CollectionSortItemPtrVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSortItemPtrVector_Count_get")]
  public static extern int CollectionSortItemPtrVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CollectionSortItemPtrVector_getitem")]
  public static extern void CollectionSortItemPtrVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Collection_ChangeCollectionViewMode")]
  public static extern void Collection_ChangeCollectionViewMode(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Collection_DisposeChildren")]
  public static extern void Collection_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Collection_Schema_get")]
  public static extern void Collection_Schema_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Collection_Sort_get")]
  public static extern IntPtr Collection_Sort_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Collection_Sort_set")]
  public static extern void Collection_Sort_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_Add")]
  public static extern void ColorConvertActionsVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_AddRange")]
  public static extern void ColorConvertActionsVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_Clear")]
  public static extern void ColorConvertActionsVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_GetRange")]
  public static extern IntPtr ColorConvertActionsVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_Insert")]
  public static extern void ColorConvertActionsVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_InsertRange")]
  public static extern void ColorConvertActionsVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_RemoveAt")]
  public static extern void ColorConvertActionsVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_RemoveRange")]
  public static extern void ColorConvertActionsVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_Repeat")]
  public static extern IntPtr ColorConvertActionsVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_Reverse__SWIG_0")]
  public static extern void ColorConvertActionsVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_Reverse__SWIG_1")]
  public static extern void ColorConvertActionsVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_SetRange")]
  public static extern void ColorConvertActionsVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_capacity")]
  public static extern uint ColorConvertActionsVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_getBase")]
  public static extern IntPtr ColorConvertActionsVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_getitem")]
  public static extern IntPtr ColorConvertActionsVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_getitemcopy")]
  public static extern IntPtr ColorConvertActionsVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_setitem")]
  public static extern void ColorConvertActionsVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActionsVector_size")]
  public static extern uint ColorConvertActionsVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_Action_get")]
  public static extern int ColorConvertActions_Action_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_Action_set")]
  public static extern void ColorConvertActions_Action_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ColorantName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ColorConvertActions_ColorantName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ColorantName_set")]
  public static extern void ColorConvertActions_ColorantName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ConvertIntent_get")]
  public static extern int ColorConvertActions_ConvertIntent_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ConvertIntent_set")]
  public static extern void ColorConvertActions_ConvertIntent_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ConvertProfilePath_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ColorConvertActions_ConvertProfilePath_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ConvertProfilePath_set")]
  public static extern void ColorConvertActions_ConvertProfilePath_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ConvertProfile_get")]
  public static extern int ColorConvertActions_ConvertProfile_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_ConvertProfile_set")]
  public static extern void ColorConvertActions_ConvertProfile_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_DisposeChildren")]
  public static extern void ColorConvertActions_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_EmbedColorProfile_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_EmbedColorProfile_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_EmbedColorProfile_set")]
  public static extern void ColorConvertActions_EmbedColorProfile_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_InkAlias_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ColorConvertActions_InkAlias_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_InkAlias_set")]
  public static extern void ColorConvertActions_InkAlias_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_IntentToMatch_get")]
  public static extern int ColorConvertActions_IntentToMatch_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_IntentToMatch_set")]
  public static extern void ColorConvertActions_IntentToMatch_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_IsInkAction_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_IsInkAction_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_IsInkAction_set")]
  public static extern void ColorConvertActions_IsInkAction_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_IsProcessColor_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_IsProcessColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_IsProcessColor_set")]
  public static extern void ColorConvertActions_IsProcessColor_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MaxFontSizeMatch_get")]
  public static extern double ColorConvertActions_MaxFontSizeMatch_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MaxFontSizeMatch_set")]
  public static extern void ColorConvertActions_MaxFontSizeMatch_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MinFontSizeMatch_get")]
  public static extern double ColorConvertActions_MinFontSizeMatch_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MinFontSizeMatch_set")]
  public static extern void ColorConvertActions_MinFontSizeMatch_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAllAttrs_get")]
  public static extern int ColorConvertActions_MustMatchAllAttrs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAllAttrs_set")]
  public static extern void ColorConvertActions_MustMatchAllAttrs_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAllCSAttrs_get")]
  public static extern int ColorConvertActions_MustMatchAllCSAttrs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAllCSAttrs_set")]
  public static extern void ColorConvertActions_MustMatchAllCSAttrs_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAnyAttrs_get")]
  public static extern int ColorConvertActions_MustMatchAnyAttrs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAnyAttrs_set")]
  public static extern void ColorConvertActions_MustMatchAnyAttrs_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAnyCSAttrs_get")]
  public static extern int ColorConvertActions_MustMatchAnyCSAttrs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_MustMatchAnyCSAttrs_set")]
  public static extern void ColorConvertActions_MustMatchAnyCSAttrs_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_PreserveBlack_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_PreserveBlack_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_PreserveBlack_set")]
  public static extern void ColorConvertActions_PreserveBlack_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_PreserveCMYKPrimaries_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_PreserveCMYKPrimaries_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_PreserveCMYKPrimaries_set")]
  public static extern void ColorConvertActions_PreserveCMYKPrimaries_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_PromoteGrayToCMYK_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_PromoteGrayToCMYK_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_PromoteGrayToCMYK_set")]
  public static extern void ColorConvertActions_PromoteGrayToCMYK_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_UseBlackPointCompensation_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertActions_UseBlackPointCompensation_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertActions_UseBlackPointCompensation_set")]
  public static extern void ColorConvertActions_UseBlackPointCompensation_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_AllowLossyCompression_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorConvertParams_AllowLossyCompression_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_AllowLossyCompression_set")]
  public static extern void ColorConvertParams_AllowLossyCompression_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_ColorConvActions_get")]
  public static extern IntPtr ColorConvertParams_ColorConvActions_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_ColorConvActions_set")]
  public static extern void ColorConvertParams_ColorConvActions_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DefaultCMYK_get")]
  public static extern int ColorConvertParams_DefaultCMYK_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DefaultCMYK_set")]
  public static extern void ColorConvertParams_DefaultCMYK_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DefaultGray_get")]
  public static extern int ColorConvertParams_DefaultGray_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DefaultGray_set")]
  public static extern void ColorConvertParams_DefaultGray_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DefaultRGB_get")]
  public static extern int ColorConvertParams_DefaultRGB_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DefaultRGB_set")]
  public static extern void ColorConvertParams_DefaultRGB_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_DisposeChildren")]
  public static extern void ColorConvertParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_IntentCMYK_get")]
  public static extern int ColorConvertParams_IntentCMYK_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_IntentCMYK_set")]
  public static extern void ColorConvertParams_IntentCMYK_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_IntentGray_get")]
  public static extern int ColorConvertParams_IntentGray_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_IntentGray_set")]
  public static extern void ColorConvertParams_IntentGray_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_IntentRGB_get")]
  public static extern int ColorConvertParams_IntentRGB_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorConvertParams_IntentRGB_set")]
  public static extern void ColorConvertParams_IntentRGB_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorSpace_DisposeChildren")]
  public static extern void ColorSpace_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorSpace_Name_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ColorSpace_Name_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorSpace_NumComponents_get")]
  public static extern int ColorSpace_NumComponents_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorSpace_PDFObject_get")]
  public static extern void ColorSpace_PDFObject_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorSpace_SameTypeEquals")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ColorSpace_SameTypeEquals(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorSpace_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ColorSpace_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorValueConverter_ConvertValues__SWIG_0")]
  public static extern IntPtr ColorValueConverter_ConvertValues__SWIG_0(HandleRef jarg1, int jarg2, int jarg3, int jarg4, uint jarg5, HandleRef jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorValueConverter_ConvertValues__SWIG_1")]
  public static extern IntPtr ColorValueConverter_ConvertValues__SWIG_1(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3, int jarg4, uint jarg5, HandleRef jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorValueConverter_ConvertValues__SWIG_2")]
  public static extern IntPtr ColorValueConverter_ConvertValues__SWIG_2(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, int jarg4, uint jarg5, HandleRef jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorValueConverter_ConvertValues__SWIG_3")]
  public static extern IntPtr ColorValueConverter_ConvertValues__SWIG_3(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, int jarg4, uint jarg5, HandleRef jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ColorValueConverter_DisposeChildren")]
  public static extern void ColorValueConverter_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Color_Space_get")]
  public static extern void Color_Space_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_Clone__SWIG_0")]
  public static extern void Container_Clone__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_Clone__SWIG_1")]
  public static extern void Container_Clone__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_ColorConvert")]
  public static extern void Container_ColorConvert(HandleRef jarg1, HandleRef jarg2, int jarg3, int jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_Content_get")]
  public static extern void Container_Content_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_Content_set")]
  public static extern void Container_Content_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_DisposeChildren")]
  public static extern void Container_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_IsCurrentlyVisible__SWIG_0")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Container_IsCurrentlyVisible__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_IsCurrentlyVisible__SWIG_1")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Container_IsCurrentlyVisible__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_MakeVisible")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Container_MakeVisible(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_MarkedContentTag_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Container_MarkedContentTag_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_MarkedContentTag_set")]
  public static extern void Container_MarkedContentTag_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_OptionalContentMembershipDict_get")]
  public static extern void Container_OptionalContentMembershipDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_OptionalContentMembershipDict_set")]
  public static extern void Container_OptionalContentMembershipDict_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_PDFDict_get")]
  public static extern void Container_PDFDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Container_SWIGUpcast")]
  public static extern IntPtr Container_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Content_AddElement__SWIG_0")]
  public static extern void Content_AddElement__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Content_AddElement__SWIG_1")]
  public static extern void Content_AddElement__SWIG_1(HandleRef jarg1, HandleRef jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Content_GetElement")]
  public static extern void Content_GetElement(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Content_NumElements_get")]
  public static extern int Content_NumElements_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Content_RemoveElement")]
  public static extern void Content_RemoveElement(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CurveToV_SWIGUpcast")]
  public static extern IntPtr CurveToV_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CurveToY_SWIGUpcast")]
  public static extern IntPtr CurveToY_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="CurveTo_SWIGUpcast")]
  public static extern IntPtr CurveTo_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DeviceNColorSpace_SWIGUpcast")]
  public static extern IntPtr DeviceNColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderConfig_DisposeChildren")]
  public static extern void DocTextFinderConfig_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderConfig_PreserveLineBreaks_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool DocTextFinderConfig_PreserveLineBreaks_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderConfig_PreserveLineBreaks_set")]
  public static extern void DocTextFinderConfig_PreserveLineBreaks_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_Add")]
  public static extern void DocTextFinderMatchVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_AddRange")]
  public static extern void DocTextFinderMatchVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_Clear")]
  public static extern void DocTextFinderMatchVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_GetRange")]
  public static extern IntPtr DocTextFinderMatchVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_Insert")]
  public static extern void DocTextFinderMatchVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_InsertRange")]
  public static extern void DocTextFinderMatchVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_RemoveAt")]
  public static extern void DocTextFinderMatchVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_RemoveRange")]
  public static extern void DocTextFinderMatchVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_Repeat")]
  public static extern IntPtr DocTextFinderMatchVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_Reverse__SWIG_0")]
  public static extern void DocTextFinderMatchVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_Reverse__SWIG_1")]
  public static extern void DocTextFinderMatchVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_SetRange")]
  public static extern void DocTextFinderMatchVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_capacity")]
  public static extern uint DocTextFinderMatchVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_getBase")]
  public static extern IntPtr DocTextFinderMatchVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_getitem")]
  public static extern IntPtr DocTextFinderMatchVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_getitemcopy")]
  public static extern IntPtr DocTextFinderMatchVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_setitem")]
  public static extern void DocTextFinderMatchVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatchVector_size")]
  public static extern uint DocTextFinderMatchVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatch_DisposeChildren")]
  public static extern void DocTextFinderMatch_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatch_MatchString_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string DocTextFinderMatch_MatchString_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderMatch_QuadInfo_get")]
  public static extern IntPtr DocTextFinderMatch_QuadInfo_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderQuadInfoVector_Count_get")]
  public static extern int DocTextFinderQuadInfoVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderQuadInfoVector_getitem")]
  public static extern void DocTextFinderQuadInfoVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderQuadInfo_DisposeChildren")]
  public static extern void DocTextFinderQuadInfo_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderQuadInfo_PageNum_get")]
  public static extern int DocTextFinderQuadInfo_PageNum_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DocTextFinderQuadInfo_Quads_get")]
  public static extern IntPtr DocTextFinderQuadInfo_Quads_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ApplyRedactions__SWIG_0")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ApplyRedactions__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ApplyRedactions__SWIG_1")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ApplyRedactions__SWIG_1(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Attachments_get")]
  public static extern IntPtr Document_Attachments_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Author_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_Author_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Author_set")]
  public static extern void Document_Author_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_BaseURI_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_BaseURI_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_BaseURI_set")]
  public static extern void Document_BaseURI_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_BookmarkRoot_get")]
  public static extern void Document_BookmarkRoot_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CloneAsPDFADocumentInternal")]
  public static extern void Document_CloneAsPDFADocumentInternal(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CloneAsPDFXDocumentInternal")]
  public static extern void Document_CloneAsPDFXDocumentInternal(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Close")]
  public static extern void Document_Close(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CollectNamesOfTree")]
  public static extern void Document_CollectNamesOfTree(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Collection_get")]
  public static extern void Document_Collection_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ColorConvertPages")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ColorConvertPages(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CompressionLevel_get")]
  public static extern int Document_CompressionLevel_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ConvertToExcel")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ConvertToExcel([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ConvertToPowerPoint")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ConvertToPowerPoint([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ConvertToWord")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ConvertToWord([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ConvertXFAFieldsToAcroFormFields")]
  public static extern uint Document_ConvertXFAFieldsToAcroFormFields(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CountXMPMetadataArrayItems")]
  public static extern int Document_CountXMPMetadataArrayItems(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CreateCollection")]
  public static extern void Document_CreateCollection(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CreateNameTree")]
  public static extern void Document_CreateNameTree(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CreatePage")]
  public static extern void Document_CreatePage(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_CreateStructTreeRoot")]
  public static extern void Document_CreateStructTreeRoot(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Creator_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_Creator_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Creator_set")]
  public static extern void Document_Creator_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_DefaultOptionalContentConfig_get")]
  public static extern void Document_DefaultOptionalContentConfig_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_DeleteOnClose_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_DeleteOnClose_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_DeleteOnClose_set")]
  public static extern void Document_DeleteOnClose_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_DeletePages__SWIG_0")]
  public static extern void Document_DeletePages__SWIG_0(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_DeletePages__SWIG_1")]
  public static extern void Document_DeletePages__SWIG_1(HandleRef jarg1, int jarg2, int jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_DisposeChildren")]
  public static extern void Document_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedFonts__SWIG_0")]
  public static extern void Document_EmbedFonts__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedFonts__SWIG_1")]
  public static extern void Document_EmbedFonts__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedFonts__SWIG_2")]
  public static extern void Document_EmbedFonts__SWIG_2(HandleRef jarg1, int jarg2, HandleRef jarg3, HandleRef jarg4, HandleRef jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedFonts__SWIG_3")]
  public static extern void Document_EmbedFonts__SWIG_3(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedFonts__SWIG_4")]
  public static extern void Document_EmbedFonts__SWIG_4(HandleRef jarg1, HandleRef jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedFonts__SWIG_5")]
  public static extern void Document_EmbedFonts__SWIG_5(HandleRef jarg1, HandleRef jarg2, int jarg3, HandleRef jarg4, HandleRef jarg5, HandleRef jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EmbedOCRFonts")]
  public static extern void Document_EmbedOCRFonts(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EnumIndirectPDFObjects")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_EnumIndirectPDFObjects(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_EnumResources")]
  public static extern void Document_EnumResources(HandleRef jarg1, int jarg2, int jarg3, int jarg4, HandleRef jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ExportAcroFormsData")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ExportAcroFormsData(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ExportAsPostScript__SWIG_0")]
  public static extern void Document_ExportAsPostScript__SWIG_0(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ExportAsPostScript__SWIG_1")]
  public static extern void Document_ExportAsPostScript__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ExportAsPostScript__SWIG_2")]
  public static extern void Document_ExportAsPostScript__SWIG_2(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ExportXFAFormsData")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ExportXFAFormsData(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FileName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_FileName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FindBookmark__SWIG_0")]
  public static extern void Document_FindBookmark__SWIG_0(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FindBookmark__SWIG_1")]
  public static extern void Document_FindBookmark__SWIG_1(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FindLabelForPageNum")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_FindLabelForPageNum(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FindPDFObjectByID")]
  public static extern void Document_FindPDFObjectByID(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FindPageNumForLabel")]
  public static extern int Document_FindPageNumForLabel(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenAcroFormFields")]
  public static extern void Document_FlattenAcroFormFields(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenNonFormAnnotations")]
  public static extern void Document_FlattenNonFormAnnotations(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenOptionalContent__SWIG_0")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_FlattenOptionalContent__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenOptionalContent__SWIG_1")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_FlattenOptionalContent__SWIG_1(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenTransparency__SWIG_0")]
  public static extern int Document_FlattenTransparency__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenTransparency__SWIG_1")]
  public static extern int Document_FlattenTransparency__SWIG_1(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenTransparency__SWIG_2")]
  public static extern int Document_FlattenTransparency__SWIG_2(HandleRef jarg1, HandleRef jarg2, int jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenXFAFormFields")]
  public static extern uint Document_FlattenXFAFormFields(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FlattenXFAFormFieldsAsIfPrinted")]
  public static extern uint Document_FlattenXFAFormFieldsAsIfPrinted(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FormsType_get")]
  public static extern int Document_FormsType_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FromHtmlFile")]
  public static extern void Document_FromHtmlFile([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_FromWebUrl")]
  public static extern void Document_FromWebUrl([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_GetFonts")]
  public static extern IntPtr Document_GetFonts(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_GetInfo")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_GetInfo(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_GetNameTree")]
  public static extern void Document_GetNameTree(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_GetPage")]
  public static extern void Document_GetPage(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_GetXMPMetadataArrayItem")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_GetXMPMetadataArrayItem(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_GetXMPMetadataProperty")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_GetXMPMetadataProperty(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_HasSignature_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_HasSignature_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ImportAcroFormsData")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ImportAcroFormsData(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ImportXFAFormsData")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_ImportXFAFormsData(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_InfoDict_get")]
  public static extern void Document_InfoDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_InsertPages__SWIG_0")]
  public static extern void Document_InsertPages__SWIG_0(HandleRef jarg1, int jarg2, HandleRef jarg3, int jarg4, int jarg5, int jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_InsertPages__SWIG_1")]
  public static extern void Document_InsertPages__SWIG_1(HandleRef jarg1, int jarg2, HandleRef jarg3, int jarg4, int jarg5, int jarg6, HandleRef jarg7, HandleRef jarg8);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_InstanceID_get")]
  public static extern IntPtr Document_InstanceID_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsDynamicXFA")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsDynamicXFA(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsEmbedded_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsEmbedded_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsEmbedded_set")]
  public static extern void Document_IsEmbedded_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsLinearized_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsLinearized_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsModified_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsModified_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsOptimized_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsOptimized_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsOptimized_set")]
  public static extern void Document_IsOptimized_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsPxDF_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsPxDF_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_IsStaticXFA")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_IsStaticXFA(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Keywords_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_Keywords_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Keywords_set")]
  public static extern void Document_Keywords_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_LoadedFonts_get")]
  public static extern IntPtr Document_LoadedFonts_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_LookForKidsInNameTree")]
  public static extern void Document_LookForKidsInNameTree(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MajorVersionIsNewerThanCurrentLibrary_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_MajorVersionIsNewerThanCurrentLibrary_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MajorVersion_get")]
  public static extern short Document_MajorVersion_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MajorVersion_set")]
  public static extern void Document_MajorVersion_set(HandleRef jarg1, short jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MergeXMPKeywords")]
  public static extern void Document_MergeXMPKeywords(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MergedXMPKeywords_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_MergedXMPKeywords_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MinorVersionIsNewerThanCurrentLibrary_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_MinorVersionIsNewerThanCurrentLibrary_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MinorVersion_get")]
  public static extern short Document_MinorVersion_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MinorVersion_set")]
  public static extern void Document_MinorVersion_set(HandleRef jarg1, short jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_MovePage")]
  public static extern void Document_MovePage(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_NeedsSave_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_NeedsSave_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_NeedsSave_set")]
  public static extern void Document_NeedsSave_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_NumPages_get")]
  public static extern int Document_NumPages_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_OptionalContentConfigs_get")]
  public static extern IntPtr Document_OptionalContentConfigs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_OptionalContentContext_get")]
  public static extern void Document_OptionalContentContext_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_OptionalContentGroups_get")]
  public static extern IntPtr Document_OptionalContentGroups_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PageLabels_get")]
  public static extern IntPtr Document_PageLabels_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PageLabels_set")]
  public static extern void Document_PageLabels_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PageMode_get")]
  public static extern int Document_PageMode_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PageMode_set")]
  public static extern void Document_PageMode_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PermRequest__SWIG_0")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_PermRequest__SWIG_0(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PermRequest__SWIG_1")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_PermRequest__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PermanentID_get")]
  public static extern IntPtr Document_PermanentID_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PermissionFlags_get")]
  public static extern int Document_PermissionFlags_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PrintToFile__SWIG_0")]
  public static extern void Document_PrintToFile__SWIG_0(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PrintToFile__SWIG_1")]
  public static extern void Document_PrintToFile__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_PrintToFile__SWIG_2")]
  public static extern void Document_PrintToFile__SWIG_2(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Print__SWIG_0")]
  public static extern void Document_Print__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Print__SWIG_1")]
  public static extern void Document_Print__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Print__SWIG_2")]
  public static extern void Document_Print__SWIG_2(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Producer_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_Producer_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Producer_set")]
  public static extern void Document_Producer_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RemoveCollection")]
  public static extern void Document_RemoveCollection(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RemoveDuplicateOCG")]
  public static extern void Document_RemoveDuplicateOCG(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RemoveNameTree")]
  public static extern void Document_RemoveNameTree(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RemoveOCG")]
  public static extern void Document_RemoveOCG(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_ReplacePages")]
  public static extern void Document_ReplacePages(HandleRef jarg1, int jarg2, HandleRef jarg3, int jarg4, int jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RequiresFullSave_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_RequiresFullSave_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RequiresFullSave_set")]
  public static extern void Document_RequiresFullSave_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RetrieveCloneAsPDFADocumentSaveFlags")]
  public static extern int Document_RetrieveCloneAsPDFADocumentSaveFlags(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RetrieveCloneAsPDFXDocumentSaveFlags")]
  public static extern int Document_RetrieveCloneAsPDFXDocumentSaveFlags(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_RolledBackDocuments_get")]
  public static extern IntPtr Document_RolledBackDocuments_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Root_get")]
  public static extern void Document_Root_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Save__SWIG_0")]
  public static extern void Document_Save__SWIG_0(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Save__SWIG_1")]
  public static extern void Document_Save__SWIG_1(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, HandleRef jarg4, HandleRef jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Save__SWIG_2")]
  public static extern void Document_Save__SWIG_2(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Save__SWIG_3")]
  public static extern void Document_Save__SWIG_3(HandleRef jarg1, int jarg2, HandleRef jarg3, HandleRef jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Save__SWIG_4")]
  public static extern void Document_Save__SWIG_4(HandleRef jarg1, int jarg2, HandleRef jarg3, HandleRef jarg4, HandleRef jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Save__SWIG_5")]
  public static extern void Document_Save__SWIG_5(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Secure__SWIG_0")]
  public static extern void Document_Secure__SWIG_0(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Secure__SWIG_1")]
  public static extern void Document_Secure__SWIG_1(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4, int jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Secure__SWIG_2")]
  public static extern void Document_Secure__SWIG_2(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4, int jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_SetInfo")]
  public static extern void Document_SetInfo(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_SetXMPMetadataArrayItem")]
  public static extern void Document_SetXMPMetadataArrayItem(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4, int jarg5, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_SetXMPMetadataProperty")]
  public static extern void Document_SetXMPMetadataProperty(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_StructTreeRoot_get")]
  public static extern void Document_StructTreeRoot_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_StructureIDTree_get")]
  public static extern void Document_StructureIDTree_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_StructureParentTree_get")]
  public static extern void Document_StructureParentTree_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Subject_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_Subject_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Subject_set")]
  public static extern void Document_Subject_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_SuppressErrors_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_SuppressErrors_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_SuppressErrors_set")]
  public static extern void Document_SuppressErrors_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Title_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_Title_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Title_set")]
  public static extern void Document_Title_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Unsecure")]
  public static extern void Document_Unsecure(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_VersionIsOlderThanCurrentLibrary_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_VersionIsOlderThanCurrentLibrary_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_VersionString_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_VersionString_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_WasRepaired_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Document_WasRepaired_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Watermark__SWIG_0")]
  public static extern void Document_Watermark__SWIG_0(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_Watermark__SWIG_1")]
  public static extern void Document_Watermark__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_XMPMetadata_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Document_XMPMetadata_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Document_XMPMetadata_set")]
  public static extern void Document_XMPMetadata_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_Add")]
  public static extern void DoubleVector_Add(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_AddRange")]
  public static extern void DoubleVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_Clear")]
  public static extern void DoubleVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_GetRange")]
  public static extern IntPtr DoubleVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_Insert")]
  public static extern void DoubleVector_Insert(HandleRef jarg1, int jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_InsertRange")]
  public static extern void DoubleVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_RemoveAt")]
  public static extern void DoubleVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_RemoveRange")]
  public static extern void DoubleVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_Repeat")]
  public static extern IntPtr DoubleVector_Repeat(double jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_Reverse__SWIG_0")]
  public static extern void DoubleVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_Reverse__SWIG_1")]
  public static extern void DoubleVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_SetRange")]
  public static extern void DoubleVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_capacity")]
  public static extern uint DoubleVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_getBase")]
  public static extern IntPtr DoubleVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_getitem")]
  public static extern double DoubleVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_getitemcopy")]
  public static extern double DoubleVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_reserve")]
  public static extern void DoubleVector_reserve(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_resize")]
  public static extern void DoubleVector_resize(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_setitem")]
  public static extern void DoubleVector_setitem(HandleRef jarg1, int jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DoubleVector_size")]
  public static extern uint DoubleVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_BypassCopyPerm_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool DrawParams_BypassCopyPerm_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_BypassCopyPerm_set")]
  public static extern void DrawParams_BypassCopyPerm_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_CancelProc_get")]
  public static extern void DrawParams_CancelProc_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_CancelProc_set")]
  public static extern void DrawParams_CancelProc_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ColorSpace_get")]
  public static extern void DrawParams_ColorSpace_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ColorSpace_set")]
  public static extern void DrawParams_ColorSpace_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_DestRect_get")]
  public static extern void DrawParams_DestRect_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_DestRect_set")]
  public static extern void DrawParams_DestRect_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_DisposeChildren")]
  public static extern void DrawParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_EnableBlackPointCompensation_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool DrawParams_EnableBlackPointCompensation_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_EnableBlackPointCompensation_set")]
  public static extern void DrawParams_EnableBlackPointCompensation_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_EnableThinLineHeuristics_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool DrawParams_EnableThinLineHeuristics_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_EnableThinLineHeuristics_set")]
  public static extern void DrawParams_EnableThinLineHeuristics_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_Flags_get")]
  public static extern int DrawParams_Flags_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_Flags_set")]
  public static extern void DrawParams_Flags_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ICCProfileCustomPath_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string DrawParams_ICCProfileCustomPath_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ICCProfileCustomPath_set")]
  public static extern void DrawParams_ICCProfileCustomPath_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ICCProfile_get")]
  public static extern int DrawParams_ICCProfile_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ICCProfile_set")]
  public static extern void DrawParams_ICCProfile_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_Matrix_get")]
  public static extern void DrawParams_Matrix_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_Matrix_set")]
  public static extern void DrawParams_Matrix_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_OptionalContentContext_get")]
  public static extern void DrawParams_OptionalContentContext_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_OptionalContentContext_set")]
  public static extern void DrawParams_OptionalContentContext_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ProgressProc_get")]
  public static extern void DrawParams_ProgressProc_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_ProgressProc_set")]
  public static extern void DrawParams_ProgressProc_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_RenderIntent_get")]
  public static extern int DrawParams_RenderIntent_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_RenderIntent_set")]
  public static extern void DrawParams_RenderIntent_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_SmoothFlags_get")]
  public static extern int DrawParams_SmoothFlags_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_SmoothFlags_set")]
  public static extern void DrawParams_SmoothFlags_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_UpdateRect_get")]
  public static extern void DrawParams_UpdateRect_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="DrawParams_UpdateRect_set")]
  public static extern void DrawParams_UpdateRect_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_BoundingBox_get")]
  public static extern void Element_BoundingBox_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Clip_get")]
  public static extern void Element_Clip_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Clip_set")]
  public static extern void Element_Clip_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Clone__SWIG_0")]
  public static extern void Element_Clone__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Clone__SWIG_1")]
  public static extern void Element_Clone__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_DisposeChildren")]
  public static extern void Element_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Matrix_get")]
  public static extern void Element_Matrix_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Matrix_set")]
  public static extern void Element_Matrix_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Rotate")]
  public static extern void Element_Rotate(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Scale")]
  public static extern void Element_Scale(HandleRef jarg1, double jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Element_Translate")]
  public static extern void Element_Translate(HandleRef jarg1, double jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="EncodingInfo_CharNames_get")]
  public static extern IntPtr EncodingInfo_CharNames_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="EncodingInfo_DisposeChildren")]
  public static extern void EncodingInfo_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="EncodingInfo_EncodingName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string EncodingInfo_EncodingName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_C0_get")]
  public static extern IntPtr ExponentialFunction_C0_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_C0_set")]
  public static extern void ExponentialFunction_C0_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_C1_get")]
  public static extern IntPtr ExponentialFunction_C1_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_C1_set")]
  public static extern void ExponentialFunction_C1_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_DisposeChildren")]
  public static extern void ExponentialFunction_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_N_get")]
  public static extern double ExponentialFunction_N_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_N_set")]
  public static extern void ExponentialFunction_N_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_SWIGUpcast")]
  public static extern IntPtr ExponentialFunction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExponentialFunction_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string ExponentialFunction_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_AlphaIsShape_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ExtendedGraphicState_AlphaIsShape_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_AlphaIsShape_set")]
  public static extern void ExtendedGraphicState_AlphaIsShape_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_ApplyAutoStroke_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ExtendedGraphicState_ApplyAutoStroke_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_ApplyAutoStroke_set")]
  public static extern void ExtendedGraphicState_ApplyAutoStroke_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_ApplyOverprintForOtherThanStroking_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ExtendedGraphicState_ApplyOverprintForOtherThanStroking_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_ApplyOverprintForOtherThanStroking_set")]
  public static extern void ExtendedGraphicState_ApplyOverprintForOtherThanStroking_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_ApplyOverprintForStroking_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ExtendedGraphicState_ApplyOverprintForStroking_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_ApplyOverprintForStroking_set")]
  public static extern void ExtendedGraphicState_ApplyOverprintForStroking_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_BlackGeneration_get")]
  public static extern void ExtendedGraphicState_BlackGeneration_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_BlackGeneration_set")]
  public static extern void ExtendedGraphicState_BlackGeneration_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_BlendMode_get")]
  public static extern int ExtendedGraphicState_BlendMode_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_BlendMode_set")]
  public static extern void ExtendedGraphicState_BlendMode_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_DisposeChildren")]
  public static extern void ExtendedGraphicState_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_OpacityForOtherThanStroking_get")]
  public static extern double ExtendedGraphicState_OpacityForOtherThanStroking_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_OpacityForOtherThanStroking_set")]
  public static extern void ExtendedGraphicState_OpacityForOtherThanStroking_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_OpacityForStroking_get")]
  public static extern double ExtendedGraphicState_OpacityForStroking_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_OpacityForStroking_set")]
  public static extern void ExtendedGraphicState_OpacityForStroking_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_OverprintMode_get")]
  public static extern int ExtendedGraphicState_OverprintMode_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_OverprintMode_set")]
  public static extern void ExtendedGraphicState_OverprintMode_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_PDFDict_get")]
  public static extern void ExtendedGraphicState_PDFDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_SmoothnessTolerance_get")]
  public static extern double ExtendedGraphicState_SmoothnessTolerance_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_SmoothnessTolerance_set")]
  public static extern void ExtendedGraphicState_SmoothnessTolerance_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_TextKnockout_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool ExtendedGraphicState_TextKnockout_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_TextKnockout_set")]
  public static extern void ExtendedGraphicState_TextKnockout_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_TransferFunction_get")]
  public static extern IntPtr ExtendedGraphicState_TransferFunction_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_TransferFunction_set")]
  public static extern void ExtendedGraphicState_TransferFunction_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_UndercolorRemoval_get")]
  public static extern void ExtendedGraphicState_UndercolorRemoval_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ExtendedGraphicState_UndercolorRemoval_set")]
  public static extern void ExtendedGraphicState_UndercolorRemoval_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_Add")]
  public static extern void FileAttachmentPtrVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_AddRange")]
  public static extern void FileAttachmentPtrVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_Clear")]
  public static extern void FileAttachmentPtrVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_GetRange")]
  public static extern IntPtr FileAttachmentPtrVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_Insert")]
  public static extern void FileAttachmentPtrVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_InsertRange")]
  public static extern void FileAttachmentPtrVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_RemoveAt")]
  public static extern void FileAttachmentPtrVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_RemoveRange")]
  public static extern void FileAttachmentPtrVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_Repeat")]
  public static extern IntPtr FileAttachmentPtrVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_Reverse__SWIG_0")]
  public static extern void FileAttachmentPtrVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_Reverse__SWIG_1")]
  public static extern void FileAttachmentPtrVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_SetRange")]
  public static extern void FileAttachmentPtrVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_capacity")]
  public static extern uint FileAttachmentPtrVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_getBase")]
  public static extern IntPtr FileAttachmentPtrVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_getitem")]
  public static extern IntPtr FileAttachmentPtrVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_getitemcopy")]
  public static extern IntPtr FileAttachmentPtrVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_reserve")]
  public static extern void FileAttachmentPtrVector_reserve(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_resize")]
  public static extern void FileAttachmentPtrVector_resize(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_setitem")]
  public static extern void FileAttachmentPtrVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachmentPtrVector_size")]
  public static extern uint FileAttachmentPtrVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_AFRelationship_get")]
  public static extern int FileAttachment_AFRelationship_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_AFRelationship_set")]
  public static extern void FileAttachment_AFRelationship_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_DisposeChildren")]
  public static extern void FileAttachment_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_FileName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FileAttachment_FileName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_FileSize_get")]
  public static extern uint FileAttachment_FileSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_GetCollectionItemNumber")]
  public static extern float FileAttachment_GetCollectionItemNumber(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_GetCollectionItemString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FileAttachment_GetCollectionItemString(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_SaveAttachmentToStreamInternal")]
  public static extern void FileAttachment_SaveAttachmentToStreamInternal(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_SaveToFile")]
  public static extern void FileAttachment_SaveToFile(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_SetCollectionItemNumber")]
  public static extern void FileAttachment_SetCollectionItemNumber(HandleRef jarg1, HandleRef jarg2, float jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_SetCollectionItemString")]
  public static extern void FileAttachment_SetCollectionItemString(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileAttachment_UpdateFromFile")]
  public static extern void FileAttachment_UpdateFromFile(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileSpecification_DisposeChildren")]
  public static extern void FileSpecification_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileSpecification_PDFObject_get")]
  public static extern void FileSpecification_PDFObject_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileSpecification_Path_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FileSpecification_Path_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FileSpecification_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FileSpecification_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ClipComplexRegions_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool FlattenTransparencyParams_ClipComplexRegions_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ClipComplexRegions_set")]
  public static extern void FlattenTransparencyParams_ClipComplexRegions_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ColorCompressionScheme_get")]
  public static extern int FlattenTransparencyParams_ColorCompressionScheme_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ColorCompressionScheme_set")]
  public static extern void FlattenTransparencyParams_ColorCompressionScheme_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ColorImageQuality_get")]
  public static extern int FlattenTransparencyParams_ColorImageQuality_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ColorImageQuality_set")]
  public static extern void FlattenTransparencyParams_ColorImageQuality_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ConvertStrokesToOutlines_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool FlattenTransparencyParams_ConvertStrokesToOutlines_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ConvertStrokesToOutlines_set")]
  public static extern void FlattenTransparencyParams_ConvertStrokesToOutlines_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_DisposeChildren")]
  public static extern void FlattenTransparencyParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ExternalDPI_get")]
  public static extern int FlattenTransparencyParams_ExternalDPI_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ExternalDPI_set")]
  public static extern void FlattenTransparencyParams_ExternalDPI_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_GrayCompressionScheme_get")]
  public static extern int FlattenTransparencyParams_GrayCompressionScheme_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_GrayCompressionScheme_set")]
  public static extern void FlattenTransparencyParams_GrayCompressionScheme_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_GrayImageQuality_get")]
  public static extern int FlattenTransparencyParams_GrayImageQuality_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_GrayImageQuality_set")]
  public static extern void FlattenTransparencyParams_GrayImageQuality_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_InternalDPI_get")]
  public static extern int FlattenTransparencyParams_InternalDPI_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_InternalDPI_set")]
  public static extern void FlattenTransparencyParams_InternalDPI_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_MaxPageFlatteningTime_get")]
  public static extern int FlattenTransparencyParams_MaxPageFlatteningTime_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_MaxPageFlatteningTime_set")]
  public static extern void FlattenTransparencyParams_MaxPageFlatteningTime_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_MonoCompressionScheme_get")]
  public static extern int FlattenTransparencyParams_MonoCompressionScheme_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_MonoCompressionScheme_set")]
  public static extern void FlattenTransparencyParams_MonoCompressionScheme_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_PreserveOverprint_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool FlattenTransparencyParams_PreserveOverprint_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_PreserveOverprint_set")]
  public static extern void FlattenTransparencyParams_PreserveOverprint_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ProfileDescription_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FlattenTransparencyParams_ProfileDescription_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_ProfileDescription_set")]
  public static extern void FlattenTransparencyParams_ProfileDescription_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_Quality_get")]
  public static extern int FlattenTransparencyParams_Quality_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_Quality_set")]
  public static extern void FlattenTransparencyParams_Quality_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_UseTextOutlines_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool FlattenTransparencyParams_UseTextOutlines_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FlattenTransparencyParams_UseTextOutlines_set")]
  public static extern void FlattenTransparencyParams_UseTextOutlines_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FontVector_Add")]
  public static extern void FontVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Form_Content_get")]
  public static extern void Form_Content_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Form_SWIGUpcast")]
  public static extern IntPtr Form_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_DisposeChildren")]
  public static extern void FormsExtensionVersionRec_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_majorVersion_get")]
  public static extern int FormsExtensionVersionRec_majorVersion_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_majorVersion_set")]
  public static extern void FormsExtensionVersionRec_majorVersion_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_minorVersion_get")]
  public static extern int FormsExtensionVersionRec_minorVersion_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_minorVersion_set")]
  public static extern void FormsExtensionVersionRec_minorVersion_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_releaseVersion_get")]
  public static extern int FormsExtensionVersionRec_releaseVersion_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_releaseVersion_set")]
  public static extern void FormsExtensionVersionRec_releaseVersion_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_subVersion_get")]
  public static extern int FormsExtensionVersionRec_subVersion_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FormsExtensionVersionRec_subVersion_set")]
  public static extern void FormsExtensionVersionRec_subVersion_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_BorderStyleDashPattern_get")]
  public static extern IntPtr FreeTextAnnotation_BorderStyleDashPattern_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_BorderStyleDashPattern_set")]
  public static extern void FreeTextAnnotation_BorderStyleDashPattern_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_BorderStyleWidth_get")]
  public static extern double FreeTextAnnotation_BorderStyleWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_BorderStyleWidth_set")]
  public static extern void FreeTextAnnotation_BorderStyleWidth_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_BorderStyle_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FreeTextAnnotation_BorderStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_BorderStyle_set")]
  public static extern void FreeTextAnnotation_BorderStyle_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_Color_get")]
  public static extern void FreeTextAnnotation_Color_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_Color_set")]
  public static extern void FreeTextAnnotation_Color_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_DefaultAppearance_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FreeTextAnnotation_DefaultAppearance_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_DefaultAppearance_set")]
  public static extern void FreeTextAnnotation_DefaultAppearance_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_DisposeChildren")]
  public static extern void FreeTextAnnotation_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_FontFace_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string FreeTextAnnotation_FontFace_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_FontFace_set")]
  public static extern void FreeTextAnnotation_FontFace_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_FontSize_get")]
  public static extern double FreeTextAnnotation_FontSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_FontSize_set")]
  public static extern void FreeTextAnnotation_FontSize_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_GenerateAppearance")]
  public static extern void FreeTextAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_Quadding_get")]
  public static extern int FreeTextAnnotation_Quadding_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_Quadding_set")]
  public static extern void FreeTextAnnotation_Quadding_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_SWIGUpcast")]
  public static extern IntPtr FreeTextAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_TextColor_get")]
  public static extern void FreeTextAnnotation_TextColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FreeTextAnnotation_TextColor_set")]
  public static extern void FreeTextAnnotation_TextColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_Add")]
  public static extern void FunctionPtrVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_AddRange")]
  public static extern void FunctionPtrVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_Clear")]
  public static extern void FunctionPtrVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_GetRange")]
  public static extern IntPtr FunctionPtrVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_Insert")]
  public static extern void FunctionPtrVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_InsertRange")]
  public static extern void FunctionPtrVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_RemoveAt")]
  public static extern void FunctionPtrVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_RemoveRange")]
  public static extern void FunctionPtrVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_Repeat")]
  public static extern IntPtr FunctionPtrVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_Reverse__SWIG_0")]
  public static extern void FunctionPtrVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_Reverse__SWIG_1")]
  public static extern void FunctionPtrVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_SetRange")]
  public static extern void FunctionPtrVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_capacity")]
  public static extern uint FunctionPtrVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_getBase")]
  public static extern IntPtr FunctionPtrVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_getitem")]
  public static extern IntPtr FunctionPtrVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_getitemcopy")]
  public static extern IntPtr FunctionPtrVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_reserve")]
  public static extern void FunctionPtrVector_reserve(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_resize")]
  public static extern void FunctionPtrVector_resize(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_setitem")]
  public static extern void FunctionPtrVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="FunctionPtrVector_size")]
  public static extern uint FunctionPtrVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_Apply")]
  public static extern IntPtr Function_Apply(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_DisposeChildren")]
  public static extern void Function_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_Domain_get")]
  public static extern IntPtr Function_Domain_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_Domain_set")]
  public static extern void Function_Domain_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_NInputs_get")]
  public static extern int Function_NInputs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_NOutputs_get")]
  public static extern int Function_NOutputs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_Range_get")]
  public static extern IntPtr Function_Range_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_Range_set")]
  public static extern void Function_Range_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Function_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Function_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GoToAction_Destination_get")]
  public static extern void GoToAction_Destination_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GoToAction_Destination_set")]
  public static extern void GoToAction_Destination_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GoToAction_DisposeChildren")]
  public static extern void GoToAction_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GoToAction_SWIGUpcast")]
  public static extern IntPtr GoToAction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_DashPattern_get")]
  public static extern IntPtr GraphicState_DashPattern_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_DashPattern_set")]
  public static extern void GraphicState_DashPattern_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_DisposeChildren")]
  public static extern void GraphicState_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_ExtendedGraphicState_get")]
  public static extern void GraphicState_ExtendedGraphicState_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_ExtendedGraphicState_set")]
  public static extern void GraphicState_ExtendedGraphicState_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_FillColor_get")]
  public static extern void GraphicState_FillColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_FillColor_set")]
  public static extern void GraphicState_FillColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_LineCap_get")]
  public static extern int GraphicState_LineCap_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_LineCap_set")]
  public static extern void GraphicState_LineCap_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_LineFlatness_get")]
  public static extern double GraphicState_LineFlatness_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_LineFlatness_set")]
  public static extern void GraphicState_LineFlatness_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_LineJoin_get")]
  public static extern int GraphicState_LineJoin_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_LineJoin_set")]
  public static extern void GraphicState_LineJoin_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_MiterLimit_get")]
  public static extern double GraphicState_MiterLimit_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_MiterLimit_set")]
  public static extern void GraphicState_MiterLimit_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_RenderIntent_get")]
  public static extern int GraphicState_RenderIntent_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_RenderIntent_set")]
  public static extern void GraphicState_RenderIntent_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_StrokeColor_get")]
  public static extern void GraphicState_StrokeColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_StrokeColor_set")]
  public static extern void GraphicState_StrokeColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_Width_get")]
  public static extern double GraphicState_Width_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="GraphicState_Width_set")]
  public static extern void GraphicState_Width_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_Clone__SWIG_0")]
  public static extern void Group_Clone__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_Clone__SWIG_1")]
  public static extern void Group_Clone__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_ColorConvert")]
  public static extern void Group_ColorConvert(HandleRef jarg1, HandleRef jarg2, int jarg3, int jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_Content_get")]
  public static extern void Group_Content_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_Content_set")]
  public static extern void Group_Content_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_DisposeChildren")]
  public static extern void Group_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Group_SWIGUpcast")]
  public static extern IntPtr Group_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="HighlightAnnotation_DisposeChildren")]
  public static extern void HighlightAnnotation_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="HighlightAnnotation_GenerateAppearance")]
  public static extern void HighlightAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="HighlightAnnotation_SWIGUpcast")]
  public static extern IntPtr HighlightAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_Alternate_get")]
  public static extern void ICCBasedColorSpace_Alternate_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_Alternate_set")]
  public static extern void ICCBasedColorSpace_Alternate_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_DisposeChildren")]
  public static extern void ICCBasedColorSpace_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_Range_get")]
  public static extern IntPtr ICCBasedColorSpace_Range_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_Range_set")]
  public static extern void ICCBasedColorSpace_Range_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_SWIGUpcast")]
  public static extern IntPtr ICCBasedColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ICCBasedColorSpace_Stream_get")]
  public static extern void ICCBasedColorSpace_Stream_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ImageDataVector_Count_get")]
  public static extern int ImageDataVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ImageDataVector_getitem")]
  public static extern void ImageDataVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_BitsPerComponent_get")]
  public static extern int Image_BitsPerComponent_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_ChangeResolution")]
  public static extern void Image_ChangeResolution(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Clone__SWIG_0")]
  public static extern void Image_Clone__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Clone__SWIG_1")]
  public static extern void Image_Clone__SWIG_1(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_ColorConvert")]
  public static extern void Image_ColorConvert(HandleRef jarg1, HandleRef jarg2, int jarg3, int jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_ColorSpace_get")]
  public static extern void Image_ColorSpace_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Compression_get")]
  public static extern int Image_Compression_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Compression_set")]
  public static extern void Image_Compression_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Data_get")]
  public static extern IntPtr Image_Data_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_DidWarningsOccurDuringImport_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Image_DidWarningsOccurDuringImport_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_DisposeChildren")]
  public static extern void Image_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_GraphicState_get")]
  public static extern void Image_GraphicState_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_GraphicState_set")]
  public static extern void Image_GraphicState_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Height_get")]
  public static extern int Image_Height_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Intent_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Image_Intent_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Intent_set")]
  public static extern void Image_Intent_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_InternalGetData")]
  public static extern void Image_InternalGetData(HandleRef jarg1, byte[] jarg2, uint jarg3, uint jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_IsImageMask_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Image_IsImageMask_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_LargeData_get")]
  public static extern IntPtr Image_LargeData_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_NumberComponents_get")]
  public static extern int Image_NumberComponents_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Rotate")]
  public static extern void Image_Rotate(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_SKGetData")]
  public static extern void Image_SKGetData(HandleRef jarg1, byte[] jarg2, uint jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_SWIGUpcast")]
  public static extern IntPtr Image_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Save__SWIG_0")]
  public static extern void Image_Save__SWIG_0(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3, HandleRef jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Save__SWIG_1")]
  public static extern void Image_Save__SWIG_1(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_SoftMask_get")]
  public static extern void Image_SoftMask_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_SoftMask_set")]
  public static extern void Image_SoftMask_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Stream_get")]
  public static extern void Image_Stream_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Translate")]
  public static extern void Image_Translate(HandleRef jarg1, double jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_Width_get")]
  public static extern int Image_Width_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_internalGetColorSpaceHival")]
  public static extern uint Image_internalGetColorSpaceHival(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_internalGetColorSpaceTable")]
  public static extern IntPtr Image_internalGetColorSpaceTable(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Image_internalGetNumColorSpaceComps")]
  public static extern uint Image_internalGetNumColorSpaceComps(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="IndexedColorSpace_Base_get")]
  public static extern IntPtr IndexedColorSpace_Base_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="IndexedColorSpace_DisposeChildren")]
  public static extern void IndexedColorSpace_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="IndexedColorSpace_HiVal_get")]
  public static extern int IndexedColorSpace_HiVal_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="IndexedColorSpace_Lookup_get")]
  public static extern IntPtr IndexedColorSpace_Lookup_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="IndexedColorSpace_SWIGUpcast")]
  public static extern IntPtr IndexedColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_AddScribble")]
  public static extern void InkAnnotation_AddScribble(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_BorderStyleDashPattern_get")]
  public static extern IntPtr InkAnnotation_BorderStyleDashPattern_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_BorderStyleDashPattern_set")]
  public static extern void InkAnnotation_BorderStyleDashPattern_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_BorderStyleWidth_get")]
  public static extern double InkAnnotation_BorderStyleWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_BorderStyleWidth_set")]
  public static extern void InkAnnotation_BorderStyleWidth_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_BorderStyle_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string InkAnnotation_BorderStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_BorderStyle_set")]
  public static extern void InkAnnotation_BorderStyle_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_DisposeChildren")]
  public static extern void InkAnnotation_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_GenerateAppearance")]
  public static extern IntPtr InkAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_GetScribble")]
  public static extern IntPtr InkAnnotation_GetScribble(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_NumScribbles_get")]
  public static extern int InkAnnotation_NumScribbles_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_RemoveScribble")]
  public static extern void InkAnnotation_RemoveScribble(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkAnnotation_SWIGUpcast")]
  public static extern IntPtr InkAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_Add")]
  public static extern void InkVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_AddRange")]
  public static extern void InkVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_Clear")]
  public static extern void InkVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_GetRange")]
  public static extern IntPtr InkVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_Insert")]
  public static extern void InkVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_InsertRange")]
  public static extern void InkVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_RemoveAt")]
  public static extern void InkVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_RemoveRange")]
  public static extern void InkVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_Repeat")]
  public static extern IntPtr InkVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_Reverse__SWIG_0")]
  public static extern void InkVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_Reverse__SWIG_1")]
  public static extern void InkVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_SetRange")]
  public static extern void InkVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_capacity")]
  public static extern uint InkVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_getBase")]
  public static extern IntPtr InkVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_getitem")]
  public static extern IntPtr InkVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_getitemcopy")]
  public static extern IntPtr InkVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_setitem")]
  public static extern void InkVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="InkVector_size")]
  public static extern uint InkVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Alias_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Ink_Alias_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Alias_set")]
  public static extern void Ink_Alias_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Angle_get")]
  public static extern double Ink_Angle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Angle_set")]
  public static extern void Ink_Angle_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Black_get")]
  public static extern double Ink_Black_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Blue_get")]
  public static extern int Ink_Blue_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_ColorantNameArray_get")]
  public static extern IntPtr Ink_ColorantNameArray_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_ColorantName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Ink_ColorantName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_ColorantName_set")]
  public static extern void Ink_ColorantName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Cyan_get")]
  public static extern double Ink_Cyan_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Density_get")]
  public static extern double Ink_Density_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Density_set")]
  public static extern void Ink_Density_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_DisposeChildren")]
  public static extern void Ink_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Frequency_get")]
  public static extern double Ink_Frequency_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Frequency_set")]
  public static extern void Ink_Frequency_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Green_get")]
  public static extern int Ink_Green_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_InkType_get")]
  public static extern int Ink_InkType_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_InkType_set")]
  public static extern void Ink_InkType_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_IsProcessColor_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Ink_IsProcessColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_IsProcessColor_set")]
  public static extern void Ink_IsProcessColor_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Magenta_get")]
  public static extern double Ink_Magenta_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_PreviewOption_get")]
  public static extern int Ink_PreviewOption_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_PreviewOption_set")]
  public static extern void Ink_PreviewOption_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Red_get")]
  public static extern int Ink_Red_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Ink_Yellow_get")]
  public static extern double Ink_Yellow_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int32Vector_Add")]
  public static extern void Int32Vector_Add(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int32Vector_Count_get")]
  public static extern int Int32Vector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int32Vector_getitem")]
  public static extern int Int32Vector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_Add")]
  public static extern void Int64Vector_Add(HandleRef jarg1, long jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_AddRange")]
  public static extern void Int64Vector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_Clear")]
  public static extern void Int64Vector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_GetRange")]
  public static extern IntPtr Int64Vector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_Insert")]
  public static extern void Int64Vector_Insert(HandleRef jarg1, int jarg2, long jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_InsertRange")]
  public static extern void Int64Vector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_RemoveAt")]
  public static extern void Int64Vector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_RemoveRange")]
  public static extern void Int64Vector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_Repeat")]
  public static extern IntPtr Int64Vector_Repeat(long jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_Reverse__SWIG_0")]
  public static extern void Int64Vector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_Reverse__SWIG_1")]
  public static extern void Int64Vector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_SetRange")]
  public static extern void Int64Vector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_capacity")]
  public static extern uint Int64Vector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_getBase")]
  public static extern IntPtr Int64Vector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_getitem")]
  public static extern long Int64Vector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_getitemcopy")]
  public static extern long Int64Vector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_reserve")]
  public static extern void Int64Vector_reserve(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_resize")]
  public static extern void Int64Vector_resize(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_setitem")]
  public static extern void Int64Vector_setitem(HandleRef jarg1, int jarg2, long jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Int64Vector_size")]
  public static extern uint Int64Vector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LabColorSpace_SWIGUpcast")]
  public static extern IntPtr LabColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_Add")]
  public static extern void LanguageSettingVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_AddRange")]
  public static extern void LanguageSettingVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_Clear")]
  public static extern void LanguageSettingVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_GetRange")]
  public static extern IntPtr LanguageSettingVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_Insert")]
  public static extern void LanguageSettingVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_InsertRange")]
  public static extern void LanguageSettingVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_RemoveAt")]
  public static extern void LanguageSettingVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_RemoveRange")]
  public static extern void LanguageSettingVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_Repeat")]
  public static extern IntPtr LanguageSettingVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_Reverse__SWIG_0")]
  public static extern void LanguageSettingVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_Reverse__SWIG_1")]
  public static extern void LanguageSettingVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_SetRange")]
  public static extern void LanguageSettingVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_capacity")]
  public static extern uint LanguageSettingVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_getBase")]
  public static extern IntPtr LanguageSettingVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_getitem")]
  public static extern IntPtr LanguageSettingVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_getitemcopy")]
  public static extern IntPtr LanguageSettingVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_setitem")]
  public static extern void LanguageSettingVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSettingVector_size")]
  public static extern uint LanguageSettingVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSetting_DisposeChildren")]
  public static extern void LanguageSetting_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSetting_Language_get")]
  public static extern int LanguageSetting_Language_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSetting_Language_set")]
  public static extern void LanguageSetting_Language_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSetting_Prohibit_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool LanguageSetting_Prohibit_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageSetting_Prohibit_set")]
  public static extern void LanguageSetting_Prohibit_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_Add")]
  public static extern void LanguageVector_Add(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_AddRange")]
  public static extern void LanguageVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_Clear")]
  public static extern void LanguageVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_GetRange")]
  public static extern IntPtr LanguageVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_Insert")]
  public static extern void LanguageVector_Insert(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_InsertRange")]
  public static extern void LanguageVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_RemoveAt")]
  public static extern void LanguageVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_RemoveRange")]
  public static extern void LanguageVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_Repeat")]
  public static extern IntPtr LanguageVector_Repeat(int jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_Reverse__SWIG_0")]
  public static extern void LanguageVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_Reverse__SWIG_1")]
  public static extern void LanguageVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_SetRange")]
  public static extern void LanguageVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_capacity")]
  public static extern uint LanguageVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_getBase")]
  public static extern IntPtr LanguageVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_getitem")]
  public static extern int LanguageVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_getitemcopy")]
  public static extern int LanguageVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_reserve")]
  public static extern void LanguageVector_reserve(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_resize")]
  public static extern void LanguageVector_resize(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_setitem")]
  public static extern void LanguageVector_setitem(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LanguageVector_size")]
  public static extern uint LanguageVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LaunchAction_DisposeChildren")]
  public static extern void LaunchAction_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LaunchAction_FileSpecification_get")]
  public static extern void LaunchAction_FileSpecification_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LaunchAction_FileSpecification_set")]
  public static extern void LaunchAction_FileSpecification_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LaunchAction_NewWindow_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool LaunchAction_NewWindow_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LaunchAction_NewWindow_set")]
  public static extern void LaunchAction_NewWindow_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LaunchAction_SWIGUpcast")]
  public static extern IntPtr LaunchAction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Library_APDFLVersion_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Library_APDFLVersion_get();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Library_DefaultTempPath_set")]
  public static extern void Library_DefaultTempPath_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Library_Terminate")]
  public static extern void Library_Terminate(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LineAnnotation_SWIGUpcast")]
  public static extern IntPtr LineAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LineTo_SWIGUpcast")]
  public static extern IntPtr LineTo_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LinkAnnotation_Action_get")]
  public static extern void LinkAnnotation_Action_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LinkAnnotation_Contents_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string LinkAnnotation_Contents_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LinkAnnotation_Contents_set")]
  public static extern void LinkAnnotation_Contents_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LinkAnnotation_Destination_get")]
  public static extern void LinkAnnotation_Destination_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="LinkAnnotation_SWIGUpcast")]
  public static extern IntPtr LinkAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Matrix_A_get")]
  public static extern double Matrix_A_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Matrix_D_get")]
  public static extern double Matrix_D_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="MoveTo_SWIGUpcast")]
  public static extern IntPtr MoveTo_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="NamedColorSpace_SWIGUpcast")]
  public static extern IntPtr NamedColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="NamedFunction_SWIGUpcast")]
  public static extern IntPtr NamedFunction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="OutputNozzle_SWIGUpcast")]
  public static extern IntPtr OutputNozzle_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFAConvertParams_AbortIfXFAIsPresent_set")]
  public static extern void PDFAConvertParams_AbortIfXFAIsPresent_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFArray_Get")]
  public static extern void PDFArray_Get(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFArray_Length_get")]
  public static extern int PDFArray_Length_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFArray_SWIGUpcast")]
  public static extern IntPtr PDFArray_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFBoolean_SWIGUpcast")]
  public static extern IntPtr PDFBoolean_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFBoolean_Value_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PDFBoolean_Value_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_Get__SWIG_0")]
  public static extern void PDFDict_Get__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_Get__SWIG_1")]
  public static extern void PDFDict_Get__SWIG_1(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_Keys_get")]
  public static extern IntPtr PDFDict_Keys_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_Put__SWIG_0")]
  public static extern void PDFDict_Put__SWIG_0(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_Put__SWIG_1")]
  public static extern void PDFDict_Put__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_Remove")]
  public static extern void PDFDict_Remove(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFDict_SWIGUpcast")]
  public static extern IntPtr PDFDict_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFInteger_SWIGUpcast")]
  public static extern IntPtr PDFInteger_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFName_DisposeChildren")]
  public static extern void PDFName_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFName_SWIGUpcast")]
  public static extern IntPtr PDFName_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFName_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PDFName_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFName_Value_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PDFName_Value_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectEnumProc_Call")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PDFObjectEnumProc_Call(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectEnumProc_CallSwigExplicitPDFObjectEnumProc")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PDFObjectEnumProc_CallSwigExplicitPDFObjectEnumProc(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectEnumProc_DisposeChildren")]
  public static extern void PDFObjectEnumProc_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectEnumProc_director_connect")]
  public static extern void PDFObjectEnumProc_director_connect(HandleRef jarg1, PDFObjectEnumProc.SwigDelegatePDFObjectEnumProc_0 jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_Add")]
  public static extern void PDFObjectPtrVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_AddRange")]
  public static extern void PDFObjectPtrVector_AddRange(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_Clear")]
  public static extern void PDFObjectPtrVector_Clear(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_GetRange")]
  public static extern IntPtr PDFObjectPtrVector_GetRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_Insert")]
  public static extern void PDFObjectPtrVector_Insert(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_InsertRange")]
  public static extern void PDFObjectPtrVector_InsertRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_RemoveAt")]
  public static extern void PDFObjectPtrVector_RemoveAt(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_RemoveRange")]
  public static extern void PDFObjectPtrVector_RemoveRange(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_Repeat")]
  public static extern IntPtr PDFObjectPtrVector_Repeat(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_Reverse__SWIG_0")]
  public static extern void PDFObjectPtrVector_Reverse__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_Reverse__SWIG_1")]
  public static extern void PDFObjectPtrVector_Reverse__SWIG_1(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_SetRange")]
  public static extern void PDFObjectPtrVector_SetRange(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_capacity")]
  public static extern uint PDFObjectPtrVector_capacity(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_getBase")]
  public static extern IntPtr PDFObjectPtrVector_getBase(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_getitem")]
  public static extern IntPtr PDFObjectPtrVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_getitemcopy")]
  public static extern IntPtr PDFObjectPtrVector_getitemcopy(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_reserve")]
  public static extern void PDFObjectPtrVector_reserve(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_resize")]
  public static extern void PDFObjectPtrVector_resize(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_setitem")]
  public static extern void PDFObjectPtrVector_setitem(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObjectPtrVector_size")]
  public static extern uint PDFObjectPtrVector_size(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Clone__SWIG_0")]
  public static extern void PDFObject_Clone__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Clone__SWIG_1")]
  public static extern void PDFObject_Clone__SWIG_1(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Clone__SWIG_2")]
  public static extern void PDFObject_Clone__SWIG_2(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Clone__SWIG_3")]
  public static extern void PDFObject_Clone__SWIG_3(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Clone__SWIG_4")]
  public static extern void PDFObject_Clone__SWIG_4(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_CompareTo")]
  public static extern int PDFObject_CompareTo(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Destroy")]
  public static extern void PDFObject_Destroy(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_DisposeChildren")]
  public static extern void PDFObject_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Document_get")]
  public static extern void PDFObject_Document_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_EnumPDFObjects")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PDFObject_EnumPDFObjects(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Generation_get")]
  public static extern int PDFObject_Generation_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_ID_get")]
  public static extern int PDFObject_ID_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_Indirect_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PDFObject_Indirect_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_PDFHashValue_get")]
  public static extern int PDFObject_PDFHashValue_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_SameTypeEquals")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PDFObject_SameTypeEquals(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PDFObject_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFObject_fromCPtr")]
  public static extern void PDFObject_fromCPtr(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFOptimizer_Optimize")]
  public static extern void PDFOptimizer_Optimize(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFOptimizer_SetCompressionQuality")]
  public static extern void PDFOptimizer_SetCompressionQuality(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFOptimizer_SetOption")]
  public static extern void PDFOptimizer_SetOption(HandleRef jarg1, int jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFOptimizer_SetRecompressionType")]
  public static extern void PDFOptimizer_SetRecompressionType(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFReal_SWIGUpcast")]
  public static extern IntPtr PDFReal_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFStream_Dict_get")]
  public static extern void PDFStream_Dict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFStream_Length_get")]
  public static extern int PDFStream_Length_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFStream_SWIGUpcast")]
  public static extern IntPtr PDFStream_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFString_SWIGUpcast")]
  public static extern IntPtr PDFString_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PDFString_Value_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PDFString_Value_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageImageParams_HorizontalResolution_set")]
  public static extern void PageImageParams_HorizontalResolution_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageImageParams_ImageColorSpace_set")]
  public static extern void PageImageParams_ImageColorSpace_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageImageParams_VerticalResolution_set")]
  public static extern void PageImageParams_VerticalResolution_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageLabelVector_Add")]
  public static extern void PageLabelVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageRangeVector_Add")]
  public static extern void PageRangeVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageRangeVector_Count_get")]
  public static extern int PageRangeVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PageRangeVector_getitem")]
  public static extern void PageRangeVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Page_Content_get")]
  public static extern void Page_Content_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Page_CropBox_get")]
  public static extern void Page_CropBox_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Page_GetAnnotation")]
  public static extern void Page_GetAnnotation(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Page_GetImage")]
  public static extern void Page_GetImage(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Page_NumAnnotations_get")]
  public static extern int Page_NumAnnotations_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Page_UpdateContent")]
  public static extern void Page_UpdateContent(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Path_GraphicState_get")]
  public static extern void Path_GraphicState_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Path_SWIGUpcast")]
  public static extern IntPtr Path_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PointVector_Add")]
  public static extern void PointVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PointVector_Count_get")]
  public static extern int PointVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PointVector_getitem")]
  public static extern void PointVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_BorderStyleDashPattern_get")]
  public static extern IntPtr PolyLineAnnotation_BorderStyleDashPattern_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_BorderStyleDashPattern_set")]
  public static extern void PolyLineAnnotation_BorderStyleDashPattern_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_BorderStyleWidth_get")]
  public static extern double PolyLineAnnotation_BorderStyleWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_BorderStyleWidth_set")]
  public static extern void PolyLineAnnotation_BorderStyleWidth_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_BorderStyle_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PolyLineAnnotation_BorderStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_BorderStyle_set")]
  public static extern void PolyLineAnnotation_BorderStyle_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_DisposeChildren")]
  public static extern void PolyLineAnnotation_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_EndPointEndingStyle_get")]
  public static extern int PolyLineAnnotation_EndPointEndingStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_EndPointEndingStyle_set")]
  public static extern void PolyLineAnnotation_EndPointEndingStyle_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_GenerateAppearance")]
  public static extern void PolyLineAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_SWIGUpcast")]
  public static extern IntPtr PolyLineAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_StartPointEndingStyle_get")]
  public static extern int PolyLineAnnotation_StartPointEndingStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_StartPointEndingStyle_set")]
  public static extern void PolyLineAnnotation_StartPointEndingStyle_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_Vertices_get")]
  public static extern IntPtr PolyLineAnnotation_Vertices_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolyLineAnnotation_Vertices_set")]
  public static extern void PolyLineAnnotation_Vertices_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PolygonAnnotation_SWIGUpcast")]
  public static extern IntPtr PolygonAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScriptCalculatorFunction_Code_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PostScriptCalculatorFunction_Code_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScriptCalculatorFunction_DisposeChildren")]
  public static extern void PostScriptCalculatorFunction_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScriptCalculatorFunction_SWIGUpcast")]
  public static extern IntPtr PostScriptCalculatorFunction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScriptCalculatorFunction_Stream_get")]
  public static extern void PostScriptCalculatorFunction_Stream_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScriptCalculatorFunction_ToString")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PostScriptCalculatorFunction_ToString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScript_DisposeChildren")]
  public static extern void PostScript_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScript_SWIGUpcast")]
  public static extern IntPtr PostScript_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PostScript_Stream_get")]
  public static extern void PostScript_Stream_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintCancelProc_Call")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintCancelProc_Call(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintCancelProc_CallSwigExplicitPrintCancelProc")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintCancelProc_CallSwigExplicitPrintCancelProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintCancelProc_DisposeChildren")]
  public static extern void PrintCancelProc_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintCancelProc_director_connect")]
  public static extern void PrintCancelProc_director_connect(HandleRef jarg1, PrintCancelProc.SwigDelegatePrintCancelProc_0 jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_ApplyOCGPrintOverrides_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_ApplyOCGPrintOverrides_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_ApplyOCGPrintOverrides_set")]
  public static extern void PrintParams_ApplyOCGPrintOverrides_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BinaryOK_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_BinaryOK_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BinaryOK_set")]
  public static extern void PrintParams_BinaryOK_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BitmapResolution_get")]
  public static extern uint PrintParams_BitmapResolution_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BitmapResolution_set")]
  public static extern void PrintParams_BitmapResolution_set(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BoundingBox_get")]
  public static extern IntPtr PrintParams_BoundingBox_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BoundingBox_set")]
  public static extern void PrintParams_BoundingBox_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BrokenCRDs_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_BrokenCRDs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_BrokenCRDs_set")]
  public static extern void PrintParams_BrokenCRDs_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_CenterCropBox_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_CenterCropBox_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_CenterCropBox_set")]
  public static extern void PrintParams_CenterCropBox_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DisableFlattening_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_DisableFlattening_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DisableFlattening_set")]
  public static extern void PrintParams_DisableFlattening_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DisposeChildren")]
  public static extern void PrintParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DoOPP_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_DoOPP_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DoOPP_set")]
  public static extern void PrintParams_DoOPP_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DoProofing_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_DoProofing_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DoProofing_set")]
  public static extern void PrintParams_DoProofing_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DoTiling_get")]
  public static extern int PrintParams_DoTiling_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_DoTiling_set")]
  public static extern void PrintParams_DoTiling_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Duplex_get")]
  public static extern int PrintParams_Duplex_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Duplex_set")]
  public static extern void PrintParams_Duplex_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitBG_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitBG_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitBG_set")]
  public static extern void PrintParams_EmitBG_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitColorSeps_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitColorSeps_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitColorSeps_set")]
  public static extern void PrintParams_EmitColorSeps_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitDeviceExtGState_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitDeviceExtGState_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitDeviceExtGState_set")]
  public static extern void PrintParams_EmitDeviceExtGState_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitFlatness_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitFlatness_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitFlatness_set")]
  public static extern void PrintParams_EmitFlatness_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitHalftones_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitHalftones_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitHalftones_set")]
  public static extern void PrintParams_EmitHalftones_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitInRipSeps_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitInRipSeps_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitInRipSeps_set")]
  public static extern void PrintParams_EmitInRipSeps_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitPS_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitPS_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitPS_set")]
  public static extern void PrintParams_EmitPS_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitPageClip_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitPageClip_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitPageClip_set")]
  public static extern void PrintParams_EmitPageClip_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitPageRotation_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitPageRotation_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitPageRotation_set")]
  public static extern void PrintParams_EmitPageRotation_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitRawData_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitRawData_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitRawData_set")]
  public static extern void PrintParams_EmitRawData_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitSeparableImagesOnly_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitSeparableImagesOnly_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitSeparableImagesOnly_set")]
  public static extern void PrintParams_EmitSeparableImagesOnly_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitTTFontsFirst_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitTTFontsFirst_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitTTFontsFirst_set")]
  public static extern void PrintParams_EmitTTFontsFirst_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitTransfer_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitTransfer_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitTransfer_set")]
  public static extern void PrintParams_EmitTransfer_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitUCR_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_EmitUCR_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_EmitUCR_set")]
  public static extern void PrintParams_EmitUCR_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_ExpandToFit_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_ExpandToFit_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_ExpandToFit_set")]
  public static extern void PrintParams_ExpandToFit_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_FarEastFontOpt_get")]
  public static extern int PrintParams_FarEastFontOpt_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_FarEastFontOpt_set")]
  public static extern void PrintParams_FarEastFontOpt_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_FlattenInfoExternalDPI_get")]
  public static extern float PrintParams_FlattenInfoExternalDPI_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_FlattenInfoExternalDPI_set")]
  public static extern void PrintParams_FlattenInfoExternalDPI_set(HandleRef jarg1, float jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_GradientResolution_get")]
  public static extern uint PrintParams_GradientResolution_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_GradientResolution_set")]
  public static extern void PrintParams_GradientResolution_set(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_HostBasedCM_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_HostBasedCM_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_HostBasedCM_set")]
  public static extern void PrintParams_HostBasedCM_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncBaseFonts_get")]
  public static extern int PrintParams_IncBaseFonts_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncBaseFonts_set")]
  public static extern void PrintParams_IncBaseFonts_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncCIDFonts_get")]
  public static extern int PrintParams_IncCIDFonts_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncCIDFonts_set")]
  public static extern void PrintParams_IncCIDFonts_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncEmbeddedFonts_get")]
  public static extern int PrintParams_IncEmbeddedFonts_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncEmbeddedFonts_set")]
  public static extern void PrintParams_IncEmbeddedFonts_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncOtherResources_get")]
  public static extern int PrintParams_IncOtherResources_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncOtherResources_set")]
  public static extern void PrintParams_IncOtherResources_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncProcsets_get")]
  public static extern int PrintParams_IncProcsets_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncProcsets_set")]
  public static extern void PrintParams_IncProcsets_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncTrueTypeFonts_get")]
  public static extern int PrintParams_IncTrueTypeFonts_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncTrueTypeFonts_set")]
  public static extern void PrintParams_IncTrueTypeFonts_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncType1Fonts_get")]
  public static extern int PrintParams_IncType1Fonts_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_IncType1Fonts_set")]
  public static extern void PrintParams_IncType1Fonts_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_InkBlack_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_InkBlack_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_InkBlack_set")]
  public static extern void PrintParams_InkBlack_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_LastHeight_get")]
  public static extern int PrintParams_LastHeight_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_LastHeight_set")]
  public static extern void PrintParams_LastHeight_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_LastWidth_get")]
  public static extern int PrintParams_LastWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_LastWidth_set")]
  public static extern void PrintParams_LastWidth_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_LineWidth_get")]
  public static extern float PrintParams_LineWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_LineWidth_set")]
  public static extern void PrintParams_LineWidth_set(HandleRef jarg1, float jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_MacQDPrinter_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_MacQDPrinter_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_MacQDPrinter_set")]
  public static extern void PrintParams_MacQDPrinter_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_MarkStyle_get")]
  public static extern int PrintParams_MarkStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_MarkStyle_set")]
  public static extern void PrintParams_MarkStyle_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Mirrorprint_get")]
  public static extern int PrintParams_Mirrorprint_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Mirrorprint_set")]
  public static extern void PrintParams_Mirrorprint_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Negative_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_Negative_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Negative_set")]
  public static extern void PrintParams_Negative_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_NumCollatedCopies_get")]
  public static extern uint PrintParams_NumCollatedCopies_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_NumCollatedCopies_set")]
  public static extern void PrintParams_NumCollatedCopies_set(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_OptimizeForSpeed_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_OptimizeForSpeed_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_OptimizeForSpeed_set")]
  public static extern void PrintParams_OptimizeForSpeed_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_OptionalContentContext_get")]
  public static extern IntPtr PrintParams_OptionalContentContext_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_OptionalContentContext_set")]
  public static extern void PrintParams_OptionalContentContext_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_OutputType_get")]
  public static extern int PrintParams_OutputType_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_OutputType_set")]
  public static extern void PrintParams_OutputType_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PageRanges_get")]
  public static extern IntPtr PrintParams_PageRanges_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PageRanges_set")]
  public static extern void PrintParams_PageRanges_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PaperWhite_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_PaperWhite_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PaperWhite_set")]
  public static extern void PrintParams_PaperWhite_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PrintWhatAnnot_get")]
  public static extern int PrintParams_PrintWhatAnnot_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PrintWhatAnnot_set")]
  public static extern void PrintParams_PrintWhatAnnot_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PrintWhat_get")]
  public static extern int PrintParams_PrintWhat_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PrintWhat_set")]
  public static extern void PrintParams_PrintWhat_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PsLevel_get")]
  public static extern int PrintParams_PsLevel_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_PsLevel_set")]
  public static extern void PrintParams_PsLevel_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Reverse_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_Reverse_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Reverse_set")]
  public static extern void PrintParams_Reverse_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_RotateAndCenter_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_RotateAndCenter_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_RotateAndCenter_set")]
  public static extern void PrintParams_RotateAndCenter_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Rotate_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_Rotate_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Rotate_set")]
  public static extern void PrintParams_Rotate_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SaveVM_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_SaveVM_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SaveVM_set")]
  public static extern void PrintParams_SaveVM_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Scale_get")]
  public static extern float PrintParams_Scale_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_Scale_set")]
  public static extern void PrintParams_Scale_set(HandleRef jarg1, float jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SetPageSize_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_SetPageSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SetPageSize_set")]
  public static extern void PrintParams_SetPageSize_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_ShrinkToFit_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_ShrinkToFit_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_ShrinkToFit_set")]
  public static extern void PrintParams_ShrinkToFit_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SuppressCJKSubstitution_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_SuppressCJKSubstitution_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SuppressCJKSubstitution_set")]
  public static extern void PrintParams_SuppressCJKSubstitution_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SuppressCSA_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_SuppressCSA_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SuppressCSA_set")]
  public static extern void PrintParams_SuppressCSA_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SuppressOPPWhenNoSpots_get")]
  public static extern int PrintParams_SuppressOPPWhenNoSpots_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_SuppressOPPWhenNoSpots_set")]
  public static extern void PrintParams_SuppressOPPWhenNoSpots_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TTasCIDT2_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_TTasCIDT2_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TTasCIDT2_set")]
  public static extern void PrintParams_TTasCIDT2_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TTasT42_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_TTasT42_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TTasT42_set")]
  public static extern void PrintParams_TTasT42_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TransparencyQuality_get")]
  public static extern uint PrintParams_TransparencyQuality_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TransparencyQuality_set")]
  public static extern void PrintParams_TransparencyQuality_set(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TrapType_get")]
  public static extern int PrintParams_TrapType_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_TrapType_set")]
  public static extern void PrintParams_TrapType_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseExecForm_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_UseExecForm_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseExecForm_set")]
  public static extern void PrintParams_UseExecForm_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseFontAliasNames_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_UseFontAliasNames_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseFontAliasNames_set")]
  public static extern void PrintParams_UseFontAliasNames_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseFullResolutionJP2KData_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_UseFullResolutionJP2KData_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseFullResolutionJP2KData_set")]
  public static extern void PrintParams_UseFullResolutionJP2KData_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseMaxVM_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_UseMaxVM_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseMaxVM_set")]
  public static extern void PrintParams_UseMaxVM_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseSubFileDecode_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_UseSubFileDecode_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_UseSubFileDecode_set")]
  public static extern void PrintParams_UseSubFileDecode_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_WesternMarksStyle_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintParams_WesternMarksStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_WesternMarksStyle_set")]
  public static extern void PrintParams_WesternMarksStyle_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_WhichMarks_get")]
  public static extern int PrintParams_WhichMarks_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintParams_WhichMarks_set")]
  public static extern void PrintParams_WhichMarks_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintProgressProc_Call")]
  public static extern void PrintProgressProc_Call(HandleRef jarg1, int jarg2, int jarg3, float jarg4, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg5, int jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintProgressProc_CallSwigExplicitPrintProgressProc")]
  public static extern void PrintProgressProc_CallSwigExplicitPrintProgressProc(HandleRef jarg1, int jarg2, int jarg3, float jarg4, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg5, int jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintProgressProc_DisposeChildren")]
  public static extern void PrintProgressProc_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintProgressProc_director_connect")]
  public static extern void PrintProgressProc_director_connect(HandleRef jarg1, PrintProgressProc.SwigDelegatePrintProgressProc_0 jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_BinaryOK_get")]
  public static extern int PrintUserParams_BinaryOK_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_BinaryOK_set")]
  public static extern void PrintUserParams_BinaryOK_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_ChoosePaperSourceBySize")]
  public static extern void PrintUserParams_ChoosePaperSourceBySize(HandleRef jarg1, double jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_Collate_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintUserParams_Collate_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_Collate_set")]
  public static extern void PrintUserParams_Collate_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_Command_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PrintUserParams_Command_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_Command_set")]
  public static extern void PrintUserParams_Command_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DeviceName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PrintUserParams_DeviceName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DeviceName_set")]
  public static extern void PrintUserParams_DeviceName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DisposeChildren")]
  public static extern void PrintUserParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DoOPP_get")]
  public static extern int PrintUserParams_DoOPP_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DoOPP_set")]
  public static extern void PrintUserParams_DoOPP_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DriverName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PrintUserParams_DriverName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_DriverName_set")]
  public static extern void PrintUserParams_DriverName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EmitHalftones_get")]
  public static extern int PrintUserParams_EmitHalftones_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EmitHalftones_set")]
  public static extern void PrintUserParams_EmitHalftones_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EmitToFile_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintUserParams_EmitToFile_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EmitToFile_set")]
  public static extern void PrintUserParams_EmitToFile_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EmitToPrinter_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintUserParams_EmitToPrinter_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EmitToPrinter_set")]
  public static extern void PrintUserParams_EmitToPrinter_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EndPage_get")]
  public static extern int PrintUserParams_EndPage_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EndPage_set")]
  public static extern void PrintUserParams_EndPage_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_EnumeratePaperSources")]
  public static extern IntPtr PrintUserParams_EnumeratePaperSources(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_FarEastFontOpt_get")]
  public static extern int PrintUserParams_FarEastFontOpt_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_FarEastFontOpt_set")]
  public static extern void PrintUserParams_FarEastFontOpt_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_InFileName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PrintUserParams_InFileName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_InFileName_set")]
  public static extern void PrintUserParams_InFileName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_NCopies_get")]
  public static extern int PrintUserParams_NCopies_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_NCopies_set")]
  public static extern void PrintUserParams_NCopies_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_OutFileName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PrintUserParams_OutFileName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_OutFileName_set")]
  public static extern void PrintUserParams_OutFileName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperHeight_get")]
  public static extern ushort PrintUserParams_PaperHeight_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperHeight_set")]
  public static extern void PrintUserParams_PaperHeight_set(HandleRef jarg1, ushort jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperSourceIdByName")]
  public static extern int PrintUserParams_PaperSourceIdByName(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperSource_get")]
  public static extern int PrintUserParams_PaperSource_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperSource_set")]
  public static extern void PrintUserParams_PaperSource_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperWidth_get")]
  public static extern ushort PrintUserParams_PaperWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PaperWidth_set")]
  public static extern void PrintUserParams_PaperWidth_set(HandleRef jarg1, ushort jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PortName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string PrintUserParams_PortName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PortName_set")]
  public static extern void PrintUserParams_PortName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PosePrintDialog")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintUserParams_PosePrintDialog(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PrintAnnots_get")]
  public static extern int PrintUserParams_PrintAnnots_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PrintAnnots_set")]
  public static extern void PrintUserParams_PrintAnnots_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PrintParams_get")]
  public static extern void PrintUserParams_PrintParams_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PsLevel_get")]
  public static extern int PrintUserParams_PsLevel_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_PsLevel_set")]
  public static extern void PrintUserParams_PsLevel_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_Reverse_get")]
  public static extern int PrintUserParams_Reverse_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_Reverse_set")]
  public static extern void PrintUserParams_Reverse_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_ShrinkToFit_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintUserParams_ShrinkToFit_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_ShrinkToFit_set")]
  public static extern void PrintUserParams_ShrinkToFit_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_StartPage_get")]
  public static extern int PrintUserParams_StartPage_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_StartPage_set")]
  public static extern void PrintUserParams_StartPage_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_StartResult_get")]
  public static extern int PrintUserParams_StartResult_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_StartResult_set")]
  public static extern void PrintUserParams_StartResult_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_TransQuality_get")]
  public static extern int PrintUserParams_TransQuality_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_TransQuality_set")]
  public static extern void PrintUserParams_TransQuality_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_UpdateDevModeAndNamesFromPrintDlgInternal")]
  public static extern void PrintUserParams_UpdateDevModeAndNamesFromPrintDlgInternal(HandleRef jarg1, IntPtr jarg2, IntPtr jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_UpdateDevModeFromPrintUserParamsInternal")]
  public static extern void PrintUserParams_UpdateDevModeFromPrintUserParamsInternal(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_UpdatePrintUserParamsFromDevModeInternal")]
  public static extern void PrintUserParams_UpdatePrintUserParamsFromDevModeInternal(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_UseCustomPaperSize_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool PrintUserParams_UseCustomPaperSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_UseCustomPaperSize_set")]
  public static extern void PrintUserParams_UseCustomPaperSize_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="PrintUserParams_UseDefaultPrinter")]
  public static extern void PrintUserParams_UseDefaultPrinter(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_Blue_get")]
  public static extern int QRColor_Blue_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_Blue_set")]
  public static extern void QRColor_Blue_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_DisposeChildren")]
  public static extern void QRColor_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_Green_get")]
  public static extern int QRColor_Green_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_Green_set")]
  public static extern void QRColor_Green_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_Red_get")]
  public static extern int QRColor_Red_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QRColor_Red_set")]
  public static extern void QRColor_Red_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_BackgroundColor_get")]
  public static extern void QREncodeParams_BackgroundColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_BackgroundColor_set")]
  public static extern void QREncodeParams_BackgroundColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_CodeColor_get")]
  public static extern void QREncodeParams_CodeColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_CodeColor_set")]
  public static extern void QREncodeParams_CodeColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_DisposeChildren")]
  public static extern void QREncodeParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_ErrorCorrectionLevel_get")]
  public static extern int QREncodeParams_ErrorCorrectionLevel_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_ErrorCorrectionLevel_set")]
  public static extern void QREncodeParams_ErrorCorrectionLevel_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_Height_get")]
  public static extern double QREncodeParams_Height_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_Height_set")]
  public static extern void QREncodeParams_Height_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_QuietZoneSize_get")]
  public static extern uint QREncodeParams_QuietZoneSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_QuietZoneSize_set")]
  public static extern void QREncodeParams_QuietZoneSize_set(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_TextToEncode_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string QREncodeParams_TextToEncode_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_TextToEncode_set")]
  public static extern void QREncodeParams_TextToEncode_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_Width_get")]
  public static extern double QREncodeParams_Width_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_Width_set")]
  public static extern void QREncodeParams_Width_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_X_get")]
  public static extern double QREncodeParams_X_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_X_set")]
  public static extern void QREncodeParams_X_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_Y_get")]
  public static extern double QREncodeParams_Y_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QREncodeParams_Y_set")]
  public static extern void QREncodeParams_Y_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QuadVector_Add")]
  public static extern void QuadVector_Add(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QuadVector_Count_get")]
  public static extern int QuadVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="QuadVector_getitem")]
  public static extern void QuadVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="RectSegment_SWIGUpcast")]
  public static extern IntPtr RectSegment_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Rect_Height_get")]
  public static extern double Rect_Height_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Rect_Width_get")]
  public static extern double Rect_Width_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Align_get")]
  public static extern int Redaction_Align_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Align_set")]
  public static extern void Redaction_Align_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_BorderColor_get")]
  public static extern void Redaction_BorderColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_BorderColor_set")]
  public static extern void Redaction_BorderColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_DisposeChildren")]
  public static extern void Redaction_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_DrawBorder_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Redaction_DrawBorder_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_DrawBorder_set")]
  public static extern void Redaction_DrawBorder_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FillColor_get")]
  public static extern void Redaction_FillColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FillNormal_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Redaction_FillNormal_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FillNormal_set")]
  public static extern void Redaction_FillNormal_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FillOpacity_get")]
  public static extern double Redaction_FillOpacity_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FillRedacted_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Redaction_FillRedacted_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FillRedacted_set")]
  public static extern void Redaction_FillRedacted_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FontFace_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Redaction_FontFace_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FontFace_set")]
  public static extern void Redaction_FontFace_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FontSize_get")]
  public static extern double Redaction_FontSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_FontSize_set")]
  public static extern void Redaction_FontSize_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_InternalColor_get")]
  public static extern void Redaction_InternalColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_InternalColor_set")]
  public static extern void Redaction_InternalColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Note_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Redaction_Note_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Note_set")]
  public static extern void Redaction_Note_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_OverlayFont_get")]
  public static extern void Redaction_OverlayFont_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_OverlayFont_set")]
  public static extern void Redaction_OverlayFont_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_OverlayText_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string Redaction_OverlayText_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_OverlayText_set")]
  public static extern void Redaction_OverlayText_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_PageNo_get")]
  public static extern int Redaction_PageNo_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_PageNo_set")]
  public static extern void Redaction_PageNo_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Quads_get")]
  public static extern IntPtr Redaction_Quads_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Quads_set")]
  public static extern void Redaction_Quads_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Repeat_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Redaction_Repeat_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_Repeat_set")]
  public static extern void Redaction_Repeat_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_SWIGUpcast")]
  public static extern IntPtr Redaction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_ScaleToFit_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool Redaction_ScaleToFit_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_ScaleToFit_set")]
  public static extern void Redaction_ScaleToFit_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_SetFillColor")]
  public static extern void Redaction_SetFillColor(HandleRef jarg1, HandleRef jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_TextColor_get")]
  public static extern void Redaction_TextColor_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Redaction_TextColor_set")]
  public static extern void Redaction_TextColor_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="RemoteGoToAction_SWIGUpcast")]
  public static extern IntPtr RemoteGoToAction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SWIGFreeMallocdData_PDFL")]
  public static extern void SWIGFreeMallocdData_PDFL(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SeparationColorSpace_SWIGUpcast")]
  public static extern IntPtr SeparationColorSpace_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="ShadingPattern_SWIGUpcast")]
  public static extern IntPtr ShadingPattern_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_AddDigitalSignature")]
  public static extern void SignDoc_AddDigitalSignature(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_AddSigPolicy")]
  public static extern int SignDoc_AddSigPolicy(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_AddSigPolicyQualifierURI")]
  public static extern void SignDoc_AddSigPolicyQualifierURI(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_AddSigPolicyQualifierUserNotice")]
  public static extern void SignDoc_AddSigPolicyQualifierUserNotice(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, HandleRef jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_CreateCancelProc")]
  public static extern void SignDoc_CreateCancelProc(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_CreateProgressMonitor")]
  public static extern void SignDoc_CreateProgressMonitor(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_CredentialDataFormat_get")]
  public static extern int SignDoc_CredentialDataFormat_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_CredentialDataFormat_set")]
  public static extern void SignDoc_CredentialDataFormat_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_DigestCategory_get")]
  public static extern int SignDoc_DigestCategory_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_DigestCategory_set")]
  public static extern void SignDoc_DigestCategory_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_DisposeChildren")]
  public static extern void SignDoc_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_DocSignType_get")]
  public static extern int SignDoc_DocSignType_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_DocSignType_set")]
  public static extern void SignDoc_DocSignType_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_FieldID_get")]
  public static extern int SignDoc_FieldID_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_FieldID_set")]
  public static extern void SignDoc_FieldID_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_FieldName_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string SignDoc_FieldName_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_FieldName_set")]
  public static extern void SignDoc_FieldName_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_OutputPath_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string SignDoc_OutputPath_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_OutputPath_set")]
  public static extern void SignDoc_OutputPath_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetFieldObject")]
  public static extern void SignDoc_SetFieldObject(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetNonPfxPassPhrase")]
  public static extern void SignDoc_SetNonPfxPassPhrase(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, uint jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetNonPfxPrivateKey")]
  public static extern void SignDoc_SetNonPfxPrivateKey(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, uint jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetNonPfxSignerCert")]
  public static extern void SignDoc_SetNonPfxSignerCert(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, uint jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetPfxCredentials")]
  public static extern void SignDoc_SetPfxCredentials(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetPfxPassPhrase")]
  public static extern void SignDoc_SetPfxPassPhrase(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, uint jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SetSignerInfo")]
  public static extern void SignDoc_SetSignerInfo(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, float jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg5, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg6, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg7, int jarg8);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SignatureBoxPageNumber_get")]
  public static extern uint SignDoc_SignatureBoxPageNumber_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SignatureBoxPageNumber_set")]
  public static extern void SignDoc_SignatureBoxPageNumber_set(HandleRef jarg1, uint jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SignatureBoxRectangle_get")]
  public static extern IntPtr SignDoc_SignatureBoxRectangle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SignDoc_SignatureBoxRectangle_set")]
  public static extern void SignDoc_SignatureBoxRectangle_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_BorderStyleDashPattern_get")]
  public static extern IntPtr SquareAnnotation_BorderStyleDashPattern_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_BorderStyleDashPattern_set")]
  public static extern void SquareAnnotation_BorderStyleDashPattern_set(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_BorderStyleWidth_get")]
  public static extern double SquareAnnotation_BorderStyleWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_BorderStyleWidth_set")]
  public static extern void SquareAnnotation_BorderStyleWidth_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_BorderStyle_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string SquareAnnotation_BorderStyle_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_BorderStyle_set")]
  public static extern void SquareAnnotation_BorderStyle_set(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_DisposeChildren")]
  public static extern void SquareAnnotation_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_GenerateAppearance")]
  public static extern IntPtr SquareAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="SquareAnnotation_SWIGUpcast")]
  public static extern IntPtr SquareAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StringVector_Add")]
  public static extern void StringVector_Add(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StringVector_Count_get")]
  public static extern int StringVector_Count_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StringVector_getitem")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string StringVector_getitem(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_AddChild")]
  public static extern void StructElement_AddChild(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_AddMarkedContentRef")]
  public static extern void StructElement_AddMarkedContentRef(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_DisposeChildren")]
  public static extern void StructElement_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_Document_get")]
  public static extern void StructElement_Document_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_KidCount_get")]
  public static extern int StructElement_KidCount_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_PDFDict_get")]
  public static extern void StructElement_PDFDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_ParentIsTreeRoot")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool StructElement_ParentIsTreeRoot(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructElement_Type_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string StructElement_Type_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_AddChild")]
  public static extern void StructTreeRoot_AddChild(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_DisposeChildren")]
  public static extern void StructTreeRoot_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_Document_get")]
  public static extern void StructTreeRoot_Document_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_FindElementFromID")]
  public static extern void StructTreeRoot_FindElementFromID(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_GetKid")]
  public static extern void StructTreeRoot_GetKid(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_KidCount_get")]
  public static extern int StructTreeRoot_KidCount_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="StructTreeRoot_PDFDict_get")]
  public static extern void StructTreeRoot_PDFDict_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="TextMarkupAnnotation_GenerateAppearance")]
  public static extern void TextMarkupAnnotation_GenerateAppearance(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="TextMarkupAnnotation_SWIGUpcast")]
  public static extern IntPtr TextMarkupAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="TextRun_Text_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string TextRun_Text_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Text_GetRun")]
  public static extern void Text_GetRun(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Text_NumberOfRuns_get")]
  public static extern int Text_NumberOfRuns_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="Text_SWIGUpcast")]
  public static extern IntPtr Text_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="URIAction_SWIGUpcast")]
  public static extern IntPtr URIAction_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="UnderlineAnnotation_SWIGUpcast")]
  public static extern IntPtr UnderlineAnnotation_SWIGUpcast(IntPtr jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_ConversionTimeMs_get")]
  public static extern int WebConvertInfo_ConversionTimeMs_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_DisposeChildren")]
  public static extern void WebConvertInfo_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_PageCount_get")]
  public static extern int WebConvertInfo_PageCount_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_PageCount_set")]
  public static extern void WebConvertInfo_PageCount_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_Populate")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool WebConvertInfo_Populate(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_SourceUrl_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string WebConvertInfo_SourceUrl_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebConvertInfo_Title_get")]
  [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))]
  public static extern string WebConvertInfo_Title_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_CustomPageHeight_get")]
  public static extern double WebToPDFConvertParams_CustomPageHeight_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_CustomPageWidth_get")]
  public static extern double WebToPDFConvertParams_CustomPageWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_CustomViewportHeight_get")]
  public static extern int WebToPDFConvertParams_CustomViewportHeight_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_CustomViewportWidth_get")]
  public static extern int WebToPDFConvertParams_CustomViewportWidth_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_DisplayHeaderFooter_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool WebToPDFConvertParams_DisplayHeaderFooter_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_DisplayHeaderFooter_set")]
  public static extern void WebToPDFConvertParams_DisplayHeaderFooter_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_DisposeChildren")]
  public static extern void WebToPDFConvertParams_DisposeChildren(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_DownsamplingDPI_get")]
  public static extern int WebToPDFConvertParams_DownsamplingDPI_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_DownsamplingDPI_set")]
  public static extern void WebToPDFConvertParams_DownsamplingDPI_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_EnableVerboseLogging_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool WebToPDFConvertParams_EnableVerboseLogging_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_EnableVerboseLogging_set")]
  public static extern void WebToPDFConvertParams_EnableVerboseLogging_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_GenerateTaggedPDF_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool WebToPDFConvertParams_GenerateTaggedPDF_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_GenerateTaggedPDF_set")]
  public static extern void WebToPDFConvertParams_GenerateTaggedPDF_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_ImageCompression_get")]
  public static extern int WebToPDFConvertParams_ImageCompression_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_ImageCompression_set")]
  public static extern void WebToPDFConvertParams_ImageCompression_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_MarginBottom_get")]
  public static extern double WebToPDFConvertParams_MarginBottom_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_MarginLeft_get")]
  public static extern double WebToPDFConvertParams_MarginLeft_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_MarginRight_get")]
  public static extern double WebToPDFConvertParams_MarginRight_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_MarginTop_get")]
  public static extern double WebToPDFConvertParams_MarginTop_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PageOrientation_get")]
  public static extern int WebToPDFConvertParams_PageOrientation_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PageOrientation_set")]
  public static extern void WebToPDFConvertParams_PageOrientation_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PageSize_get")]
  public static extern int WebToPDFConvertParams_PageSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PageSize_set")]
  public static extern void WebToPDFConvertParams_PageSize_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PreferCSSPageSize_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool WebToPDFConvertParams_PreferCSSPageSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PreferCSSPageSize_set")]
  public static extern void WebToPDFConvertParams_PreferCSSPageSize_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PrintBackground_get")]
  [return: MarshalAs(UnmanagedType.I1)]
  public static extern bool WebToPDFConvertParams_PrintBackground_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_PrintBackground_set")]
  public static extern void WebToPDFConvertParams_PrintBackground_set(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_Scale_get")]
  public static extern double WebToPDFConvertParams_Scale_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_Scale_set")]
  public static extern void WebToPDFConvertParams_Scale_set(HandleRef jarg1, double jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_SetCustomPageSize")]
  public static extern void WebToPDFConvertParams_SetCustomPageSize(HandleRef jarg1, double jarg2, double jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_SetCustomViewport")]
  public static extern void WebToPDFConvertParams_SetCustomViewport(HandleRef jarg1, int jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_SetMargins")]
  public static extern void WebToPDFConvertParams_SetMargins(HandleRef jarg1, double jarg2, double jarg3, double jarg4, double jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_TimeoutSeconds_get")]
  public static extern int WebToPDFConvertParams_TimeoutSeconds_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_TimeoutSeconds_set")]
  public static extern void WebToPDFConvertParams_TimeoutSeconds_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_ViewportSize_get")]
  public static extern int WebToPDFConvertParams_ViewportSize_get(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="WebToPDFConvertParams_ViewportSize_set")]
  public static extern void WebToPDFConvertParams_ViewportSize_set(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Action")]
  public static extern void delete_Action(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Annotation")]
  public static extern void delete_Annotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_AxialShadingPattern")]
  public static extern void delete_AxialShadingPattern(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_BaseInputNozzle")]
  public static extern void delete_BaseInputNozzle(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_BaseOutputNozzle")]
  public static extern void delete_BaseOutputNozzle(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Bookmark")]
  public static extern void delete_Bookmark(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ByteVector")]
  public static extern void delete_ByteVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CDotNetStreamFile")]
  public static extern void delete_CDotNetStreamFile(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CalGrayColorSpace")]
  public static extern void delete_CalGrayColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CalRGBColorSpace")]
  public static extern void delete_CalRGBColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CancelProc")]
  public static extern void delete_CancelProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CircleAnnotation")]
  public static extern void delete_CircleAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Clip")]
  public static extern void delete_Clip(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ClosePath")]
  public static extern void delete_ClosePath(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Collection")]
  public static extern void delete_Collection(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CollectionSchema")]
  public static extern void delete_CollectionSchema(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CollectionSchemaField")]
  public static extern void delete_CollectionSchemaField(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CollectionSortItem")]
  public static extern void delete_CollectionSortItem(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CollectionSortItemPtrVector")]
  public static extern void delete_CollectionSortItemPtrVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Color")]
  public static extern void delete_Color(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ColorConvertActions")]
  public static extern void delete_ColorConvertActions(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ColorConvertActionsVector")]
  public static extern void delete_ColorConvertActionsVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ColorConvertParams")]
  public static extern void delete_ColorConvertParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ColorSpace")]
  public static extern void delete_ColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ColorValueConverter")]
  public static extern void delete_ColorValueConverter(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Container")]
  public static extern void delete_Container(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Content")]
  public static extern void delete_Content(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CurveTo")]
  public static extern void delete_CurveTo(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CurveToV")]
  public static extern void delete_CurveToV(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_CurveToY")]
  public static extern void delete_CurveToY(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DeviceNColorSpace")]
  public static extern void delete_DeviceNColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DocTextFinder")]
  public static extern void delete_DocTextFinder(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DocTextFinderConfig")]
  public static extern void delete_DocTextFinderConfig(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DocTextFinderMatch")]
  public static extern void delete_DocTextFinderMatch(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DocTextFinderMatchVector")]
  public static extern void delete_DocTextFinderMatchVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DocTextFinderQuadInfo")]
  public static extern void delete_DocTextFinderQuadInfo(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DocTextFinderQuadInfoVector")]
  public static extern void delete_DocTextFinderQuadInfoVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Document")]
  public static extern void delete_Document(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DoubleVector")]
  public static extern void delete_DoubleVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_DrawParams")]
  public static extern void delete_DrawParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Element")]
  public static extern void delete_Element(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_EncodingInfo")]
  public static extern void delete_EncodingInfo(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ExponentialFunction")]
  public static extern void delete_ExponentialFunction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ExtendedGraphicState")]
  public static extern void delete_ExtendedGraphicState(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FileAttachment")]
  public static extern void delete_FileAttachment(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FileAttachmentPtrVector")]
  public static extern void delete_FileAttachmentPtrVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FileSpecification")]
  public static extern void delete_FileSpecification(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FlattenTransparencyParams")]
  public static extern void delete_FlattenTransparencyParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Font")]
  public static extern void delete_Font(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FontVector")]
  public static extern void delete_FontVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Form")]
  public static extern void delete_Form(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FormsExtensionVersionRec")]
  public static extern void delete_FormsExtensionVersionRec(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FreeTextAnnotation")]
  public static extern void delete_FreeTextAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Function")]
  public static extern void delete_Function(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_FunctionPtrVector")]
  public static extern void delete_FunctionPtrVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_GoToAction")]
  public static extern void delete_GoToAction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_GraphicState")]
  public static extern void delete_GraphicState(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Group")]
  public static extern void delete_Group(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_HighlightAnnotation")]
  public static extern void delete_HighlightAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ICCBasedColorSpace")]
  public static extern void delete_ICCBasedColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Image")]
  public static extern void delete_Image(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ImageCollection")]
  public static extern void delete_ImageCollection(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ImageData")]
  public static extern void delete_ImageData(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ImageDataVector")]
  public static extern void delete_ImageDataVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ImageSaveParams")]
  public static extern void delete_ImageSaveParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_IndexedColorSpace")]
  public static extern void delete_IndexedColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Ink")]
  public static extern void delete_Ink(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_InkAnnotation")]
  public static extern void delete_InkAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_InkVector")]
  public static extern void delete_InkVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Int32Vector")]
  public static extern void delete_Int32Vector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Int64Vector")]
  public static extern void delete_Int64Vector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_JavaStreamFile")]
  public static extern void delete_JavaStreamFile(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LabColorSpace")]
  public static extern void delete_LabColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LanguageSetting")]
  public static extern void delete_LanguageSetting(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LanguageSettingVector")]
  public static extern void delete_LanguageSettingVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LanguageVector")]
  public static extern void delete_LanguageVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LaunchAction")]
  public static extern void delete_LaunchAction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Library")]
  public static extern void delete_Library(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LineAnnotation")]
  public static extern void delete_LineAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LineTo")]
  public static extern void delete_LineTo(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LinkAnnotation")]
  public static extern void delete_LinkAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_LogParams")]
  public static extern void delete_LogParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Matrix")]
  public static extern void delete_Matrix(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_MoveTo")]
  public static extern void delete_MoveTo(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_NameTree")]
  public static extern void delete_NameTree(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_NamedColorSpace")]
  public static extern void delete_NamedColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_NamedFunction")]
  public static extern void delete_NamedFunction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_NumberTree")]
  public static extern void delete_NumberTree(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OCREngine")]
  public static extern void delete_OCREngine(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OCRParams")]
  public static extern void delete_OCRParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentConfig")]
  public static extern void delete_OptionalContentConfig(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentConfigVector")]
  public static extern void delete_OptionalContentConfigVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentContext")]
  public static extern void delete_OptionalContentContext(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentGroup")]
  public static extern void delete_OptionalContentGroup(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentGroupVector")]
  public static extern void delete_OptionalContentGroupVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentMembershipDict")]
  public static extern void delete_OptionalContentMembershipDict(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentOrderArray")]
  public static extern void delete_OptionalContentOrderArray(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentOrderLeaf")]
  public static extern void delete_OptionalContentOrderLeaf(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OptionalContentOrderNode")]
  public static extern void delete_OptionalContentOrderNode(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_OutputNozzle")]
  public static extern void delete_OutputNozzle(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFAConvertParams")]
  public static extern void delete_PDFAConvertParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFArray")]
  public static extern void delete_PDFArray(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFBoolean")]
  public static extern void delete_PDFBoolean(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFDict")]
  public static extern void delete_PDFDict(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFInteger")]
  public static extern void delete_PDFInteger(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFName")]
  public static extern void delete_PDFName(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFObject")]
  public static extern void delete_PDFObject(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFObjectEnumProc")]
  public static extern void delete_PDFObjectEnumProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFObjectPtrVector")]
  public static extern void delete_PDFObjectPtrVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFOptimizer")]
  public static extern void delete_PDFOptimizer(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFReal")]
  public static extern void delete_PDFReal(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFStream")]
  public static extern void delete_PDFStream(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFString")]
  public static extern void delete_PDFString(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PDFXConvertParams")]
  public static extern void delete_PDFXConvertParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Page")]
  public static extern void delete_Page(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PageImageParams")]
  public static extern void delete_PageImageParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PageLabel")]
  public static extern void delete_PageLabel(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PageLabelVector")]
  public static extern void delete_PageLabelVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PageRange")]
  public static extern void delete_PageRange(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PageRangeVector")]
  public static extern void delete_PageRangeVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PaperSource")]
  public static extern void delete_PaperSource(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Path")]
  public static extern void delete_Path(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Pattern")]
  public static extern void delete_Pattern(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Point")]
  public static extern void delete_Point(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PointVector")]
  public static extern void delete_PointVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PolyLineAnnotation")]
  public static extern void delete_PolyLineAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PolygonAnnotation")]
  public static extern void delete_PolygonAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PostScript")]
  public static extern void delete_PostScript(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PostScriptCalculatorFunction")]
  public static extern void delete_PostScriptCalculatorFunction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PrintCancelProc")]
  public static extern void delete_PrintCancelProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PrintParams")]
  public static extern void delete_PrintParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PrintProgressProc")]
  public static extern void delete_PrintProgressProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_PrintUserParams")]
  public static extern void delete_PrintUserParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ProgressMonitor")]
  public static extern void delete_ProgressMonitor(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_QRColor")]
  public static extern void delete_QRColor(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_QREncodeParams")]
  public static extern void delete_QREncodeParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Quad")]
  public static extern void delete_Quad(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_QuadVector")]
  public static extern void delete_QuadVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Rect")]
  public static extern void delete_Rect(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_RectSegment")]
  public static extern void delete_RectSegment(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Redaction")]
  public static extern void delete_Redaction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_RemoteDestination")]
  public static extern void delete_RemoteDestination(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_RemoteGoToAction")]
  public static extern void delete_RemoteGoToAction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_RenderProgressProc")]
  public static extern void delete_RenderProgressProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ReportProc")]
  public static extern void delete_ReportProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_RolledBackDocument")]
  public static extern void delete_RolledBackDocument(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_RolledBackDocumentVector")]
  public static extern void delete_RolledBackDocumentVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Segment")]
  public static extern void delete_Segment(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_SeparationColorSpace")]
  public static extern void delete_SeparationColorSpace(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_SeparationParams")]
  public static extern void delete_SeparationParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_SeparationPlate")]
  public static extern void delete_SeparationPlate(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Shading")]
  public static extern void delete_Shading(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ShadingPattern")]
  public static extern void delete_ShadingPattern(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_SignDoc")]
  public static extern void delete_SignDoc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_SquareAnnotation")]
  public static extern void delete_SquareAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_StringVector")]
  public static extern void delete_StringVector(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_StructElement")]
  public static extern void delete_StructElement(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_StructTreeRoot")]
  public static extern void delete_StructTreeRoot(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Style")]
  public static extern void delete_Style(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_StyleTransition")]
  public static extern void delete_StyleTransition(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Text")]
  public static extern void delete_Text(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_TextMarkupAnnotation")]
  public static extern void delete_TextMarkupAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_TextRun")]
  public static extern void delete_TextRun(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_TextState")]
  public static extern void delete_TextState(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_URIAction")]
  public static extern void delete_URIAction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_UnderlineAnnotation")]
  public static extern void delete_UnderlineAnnotation(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_ViewDestination")]
  public static extern void delete_ViewDestination(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WatermarkParams")]
  public static extern void delete_WatermarkParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WatermarkTextParams")]
  public static extern void delete_WatermarkTextParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WebConvertInfo")]
  public static extern void delete_WebConvertInfo(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WebToPDFConvertParams")]
  public static extern void delete_WebToPDFConvertParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_Word")]
  public static extern void delete_Word(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WordFinder")]
  public static extern void delete_WordFinder(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WordFinderConfig")]
  public static extern void delete_WordFinderConfig(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_WordProc")]
  public static extern void delete_WordProc(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="delete_XPSConvertParams")]
  public static extern void delete_XPSConvertParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ByteVector__SWIG_0")]
  public static extern IntPtr new_ByteVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_CDotNetStreamFile")]
  public static extern IntPtr new_CDotNetStreamFile();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_CSharpInputNozzle")]
  public static extern IntPtr new_CSharpInputNozzle(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_CircleAnnotation__SWIG_0")]
  public static extern IntPtr new_CircleAnnotation__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_CircleAnnotation__SWIG_1")]
  public static extern IntPtr new_CircleAnnotation__SWIG_1(HandleRef jarg1, HandleRef jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Clip")]
  public static extern IntPtr new_Clip();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ClosePath")]
  public static extern IntPtr new_ClosePath();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_CollectionSortItemPtrVector__SWIG_0")]
  public static extern IntPtr new_CollectionSortItemPtrVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ColorConvertActions")]
  public static extern IntPtr new_ColorConvertActions();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ColorConvertActionsVector")]
  public static extern IntPtr new_ColorConvertActionsVector();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ColorConvertParams")]
  public static extern IntPtr new_ColorConvertParams(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ColorValueConverter")]
  public static extern IntPtr new_ColorValueConverter();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Container__SWIG_0")]
  public static extern IntPtr new_Container__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Container__SWIG_1")]
  public static extern IntPtr new_Container__SWIG_1([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Container__SWIG_2")]
  public static extern IntPtr new_Container__SWIG_2([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Content")]
  public static extern IntPtr new_Content();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DocTextFinderConfig")]
  public static extern IntPtr new_DocTextFinderConfig();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DocTextFinderMatchVector")]
  public static extern IntPtr new_DocTextFinderMatchVector();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DocTextFinderQuadInfo")]
  public static extern IntPtr new_DocTextFinderQuadInfo();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Document__SWIG_0")]
  public static extern IntPtr new_Document__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Document__SWIG_1")]
  public static extern IntPtr new_Document__SWIG_1([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Document__SWIG_2")]
  public static extern IntPtr new_Document__SWIG_2([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Document__SWIG_3")]
  public static extern IntPtr new_Document__SWIG_3([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Document__SWIG_4")]
  public static extern IntPtr new_Document__SWIG_4(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Document__SWIG_5")]
  public static extern IntPtr new_Document__SWIG_5(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, int jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DoubleVector__SWIG_0")]
  public static extern IntPtr new_DoubleVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DoubleVector__SWIG_1")]
  public static extern IntPtr new_DoubleVector__SWIG_1(int jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DrawParams__SWIG_0")]
  public static extern IntPtr new_DrawParams__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_DrawParams__SWIG_1")]
  public static extern IntPtr new_DrawParams__SWIG_1(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ExponentialFunction")]
  public static extern IntPtr new_ExponentialFunction(HandleRef jarg1, int jarg2, HandleRef jarg3, HandleRef jarg4, double jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ExtendedGraphicState")]
  public static extern IntPtr new_ExtendedGraphicState();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FileAttachmentPtrVector__SWIG_0")]
  public static extern IntPtr new_FileAttachmentPtrVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FileAttachmentPtrVector__SWIG_1")]
  public static extern IntPtr new_FileAttachmentPtrVector__SWIG_1(int jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FileAttachment__SWIG_0")]
  public static extern IntPtr new_FileAttachment__SWIG_0(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FileAttachment__SWIG_1")]
  public static extern IntPtr new_FileAttachment__SWIG_1(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FileSpecification")]
  public static extern IntPtr new_FileSpecification(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FlattenTransparencyParams__SWIG_0")]
  public static extern IntPtr new_FlattenTransparencyParams__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FlattenTransparencyParams__SWIG_1")]
  public static extern IntPtr new_FlattenTransparencyParams__SWIG_1([MarshalAs(UnmanagedType.I1)] bool jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3, int jarg4, int jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, int jarg7);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FontVector__SWIG_0")]
  public static extern IntPtr new_FontVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FormsExtensionVersionRec")]
  public static extern IntPtr new_FormsExtensionVersionRec();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FreeTextAnnotation__SWIG_0")]
  public static extern IntPtr new_FreeTextAnnotation__SWIG_0(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FreeTextAnnotation__SWIG_1")]
  public static extern IntPtr new_FreeTextAnnotation__SWIG_1(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FunctionPtrVector__SWIG_0")]
  public static extern IntPtr new_FunctionPtrVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_FunctionPtrVector__SWIG_1")]
  public static extern IntPtr new_FunctionPtrVector__SWIG_1(int jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_GoToAction__SWIG_0")]
  public static extern IntPtr new_GoToAction__SWIG_0(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_GoToAction__SWIG_1")]
  public static extern IntPtr new_GoToAction__SWIG_1(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_GraphicState")]
  public static extern IntPtr new_GraphicState();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Group__SWIG_0")]
  public static extern IntPtr new_Group__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Group__SWIG_1")]
  public static extern IntPtr new_Group__SWIG_1(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_HighlightAnnotation__SWIG_0")]
  public static extern IntPtr new_HighlightAnnotation__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_HighlightAnnotation__SWIG_1")]
  public static extern IntPtr new_HighlightAnnotation__SWIG_1(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ICCBasedColorSpace__SWIG_0")]
  public static extern IntPtr new_ICCBasedColorSpace__SWIG_0(HandleRef jarg1, int jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_ICCBasedColorSpace__SWIG_1")]
  public static extern IntPtr new_ICCBasedColorSpace__SWIG_1(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Image__SWIG_0")]
  public static extern IntPtr new_Image__SWIG_0([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Image__SWIG_1")]
  public static extern IntPtr new_Image__SWIG_1([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Image__SWIG_2")]
  public static extern IntPtr new_Image__SWIG_2(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Image__SWIG_3")]
  public static extern IntPtr new_Image__SWIG_3(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_IndexedColorSpace")]
  public static extern IntPtr new_IndexedColorSpace(HandleRef jarg1, int jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_InkAnnotation__SWIG_0")]
  public static extern IntPtr new_InkAnnotation__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_InkAnnotation__SWIG_1")]
  public static extern IntPtr new_InkAnnotation__SWIG_1(HandleRef jarg1, HandleRef jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_InkVector")]
  public static extern IntPtr new_InkVector();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Int32Vector__SWIG_0")]
  public static extern IntPtr new_Int32Vector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Int64Vector__SWIG_0")]
  public static extern IntPtr new_Int64Vector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Int64Vector__SWIG_1")]
  public static extern IntPtr new_Int64Vector__SWIG_1(int jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_LanguageSetting")]
  public static extern IntPtr new_LanguageSetting(int jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_LanguageSettingVector")]
  public static extern IntPtr new_LanguageSettingVector();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_LanguageVector__SWIG_0")]
  public static extern IntPtr new_LanguageVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_LanguageVector__SWIG_1")]
  public static extern IntPtr new_LanguageVector__SWIG_1(int jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_LaunchAction")]
  public static extern IntPtr new_LaunchAction(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Library")]
  public static extern IntPtr new_Library(HandleRef jarg1, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg4, int jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_NamedColorSpace")]
  public static extern IntPtr new_NamedColorSpace([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_NamedFunction")]
  public static extern IntPtr new_NamedFunction([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFAConvertParams")]
  public static extern IntPtr new_PDFAConvertParams();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFDict")]
  public static extern IntPtr new_PDFDict(HandleRef jarg1, [MarshalAs(UnmanagedType.I1)] bool jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFName__SWIG_0")]
  public static extern IntPtr new_PDFName__SWIG_0([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFName__SWIG_1")]
  public static extern IntPtr new_PDFName__SWIG_1([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFObjectEnumProc")]
  public static extern IntPtr new_PDFObjectEnumProc();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFObjectPtrVector__SWIG_0")]
  public static extern IntPtr new_PDFObjectPtrVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFObjectPtrVector__SWIG_1")]
  public static extern IntPtr new_PDFObjectPtrVector__SWIG_1(int jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFOptimizer")]
  public static extern IntPtr new_PDFOptimizer();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PDFString")]
  public static extern IntPtr new_PDFString([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.I1)] bool jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PageImageParams")]
  public static extern IntPtr new_PageImageParams();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PageLabelVector__SWIG_0")]
  public static extern IntPtr new_PageLabelVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PageRangeVector__SWIG_0")]
  public static extern IntPtr new_PageRangeVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PointVector__SWIG_0")]
  public static extern IntPtr new_PointVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PolyLineAnnotation__SWIG_0")]
  public static extern IntPtr new_PolyLineAnnotation__SWIG_0(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PolyLineAnnotation__SWIG_1")]
  public static extern IntPtr new_PolyLineAnnotation__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, int jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PostScript")]
  public static extern IntPtr new_PostScript(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PostScriptCalculatorFunction")]
  public static extern IntPtr new_PostScriptCalculatorFunction(HandleRef jarg1, HandleRef jarg2, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PrintCancelProc")]
  public static extern IntPtr new_PrintCancelProc();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PrintParams")]
  public static extern IntPtr new_PrintParams();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PrintProgressProc")]
  public static extern IntPtr new_PrintProgressProc();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_PrintUserParams")]
  public static extern IntPtr new_PrintUserParams();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_QRColor")]
  public static extern IntPtr new_QRColor();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_QREncodeParams")]
  public static extern IntPtr new_QREncodeParams([MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg1, double jarg2, double jarg3, double jarg4, double jarg5, int jarg6, uint jarg7, HandleRef jarg8, HandleRef jarg9);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_QuadVector__SWIG_0")]
  public static extern IntPtr new_QuadVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_0")]
  public static extern IntPtr new_Redaction__SWIG_0(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg10, HandleRef jarg11, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg12, double jarg13, [MarshalAs(UnmanagedType.I1)] bool jarg14, [MarshalAs(UnmanagedType.I1)] bool jarg15);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_1")]
  public static extern IntPtr new_Redaction__SWIG_1(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg10, HandleRef jarg11, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg12, double jarg13, [MarshalAs(UnmanagedType.I1)] bool jarg14);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_10")]
  public static extern IntPtr new_Redaction__SWIG_10(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_11")]
  public static extern IntPtr new_Redaction__SWIG_11(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_12")]
  public static extern IntPtr new_Redaction__SWIG_12(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_13")]
  public static extern IntPtr new_Redaction__SWIG_13(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_14")]
  public static extern IntPtr new_Redaction__SWIG_14(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9, double jarg10, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg11, HandleRef jarg12, double jarg13, [MarshalAs(UnmanagedType.I1)] bool jarg14, [MarshalAs(UnmanagedType.I1)] bool jarg15);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_15")]
  public static extern IntPtr new_Redaction__SWIG_15(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9, double jarg10, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg11, HandleRef jarg12, double jarg13, [MarshalAs(UnmanagedType.I1)] bool jarg14);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_16")]
  public static extern IntPtr new_Redaction__SWIG_16(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9, double jarg10, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg11, HandleRef jarg12, double jarg13);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_17")]
  public static extern IntPtr new_Redaction__SWIG_17(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9, double jarg10, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg11, HandleRef jarg12);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_18")]
  public static extern IntPtr new_Redaction__SWIG_18(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9, double jarg10, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg11);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_19")]
  public static extern IntPtr new_Redaction__SWIG_19(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9, double jarg10);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_2")]
  public static extern IntPtr new_Redaction__SWIG_2(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg10, HandleRef jarg11, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg12, double jarg13);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_20")]
  public static extern IntPtr new_Redaction__SWIG_20(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8, HandleRef jarg9);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_21")]
  public static extern IntPtr new_Redaction__SWIG_21(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7, [MarshalAs(UnmanagedType.I1)] bool jarg8);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_22")]
  public static extern IntPtr new_Redaction__SWIG_22(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6, HandleRef jarg7);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_23")]
  public static extern IntPtr new_Redaction__SWIG_23(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, [MarshalAs(UnmanagedType.I1)] bool jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_24")]
  public static extern IntPtr new_Redaction__SWIG_24(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_25")]
  public static extern IntPtr new_Redaction__SWIG_25(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, HandleRef jarg4);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_26")]
  public static extern IntPtr new_Redaction__SWIG_26(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_3")]
  public static extern IntPtr new_Redaction__SWIG_3(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg10, HandleRef jarg11, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg12);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_4")]
  public static extern IntPtr new_Redaction__SWIG_4(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg10, HandleRef jarg11);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_5")]
  public static extern IntPtr new_Redaction__SWIG_5(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9, [MarshalAs(UnmanagedType.CustomMarshaler, MarshalTypeRef = typeof(StringMarshaler))] string jarg10);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_6")]
  public static extern IntPtr new_Redaction__SWIG_6(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8, double jarg9);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_7")]
  public static extern IntPtr new_Redaction__SWIG_7(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7, HandleRef jarg8);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_8")]
  public static extern IntPtr new_Redaction__SWIG_8(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6, [MarshalAs(UnmanagedType.I1)] bool jarg7);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_Redaction__SWIG_9")]
  public static extern IntPtr new_Redaction__SWIG_9(HandleRef jarg1, HandleRef jarg2, HandleRef jarg3, [MarshalAs(UnmanagedType.I1)] bool jarg4, [MarshalAs(UnmanagedType.I1)] bool jarg5, HandleRef jarg6);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_SignDoc")]
  public static extern IntPtr new_SignDoc();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_SquareAnnotation__SWIG_0")]
  public static extern IntPtr new_SquareAnnotation__SWIG_0(HandleRef jarg1, HandleRef jarg2);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_SquareAnnotation__SWIG_1")]
  public static extern IntPtr new_SquareAnnotation__SWIG_1(HandleRef jarg1, HandleRef jarg2, int jarg3);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_StringVector__SWIG_0")]
  public static extern IntPtr new_StringVector__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_WebConvertInfo__SWIG_0")]
  public static extern IntPtr new_WebConvertInfo__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_WebConvertInfo__SWIG_1")]
  public static extern IntPtr new_WebConvertInfo__SWIG_1(HandleRef jarg1);

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_WebToPDFConvertParams__SWIG_0")]
  public static extern IntPtr new_WebToPDFConvertParams__SWIG_0();

  [DllImport("DL210PDFLPINVOKE", EntryPoint="new_WebToPDFConvertParams__SWIG_1")]
  public static extern IntPtr new_WebToPDFConvertParams__SWIG_1(HandleRef jarg1);

}

}
