namespace Dalrifen.PDFL {

/// <summary>
/// An error that the native library reports; PDFLPINVOKE's exception helper makes it pending and
/// the wrapper that made the call throws it.
/// </summary>
public class LibraryException : global::System.ApplicationException {
  public LibraryException(int errorCode, string message) : base(message) {
    ErrorCode = errorCode;
  }

  /// <summary>
  /// The library's own error code.
  /// </summary>
  public int ErrorCode { get; }
}

}
