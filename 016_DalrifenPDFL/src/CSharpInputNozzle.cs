namespace Dalrifen.PDFL {

/// <summary>
/// An input nozzle that the native library reads from a managed stream, through a StreamFile.
/// </summary>
internal class CSharpInputNozzle : BaseInputNozzle {
  /// <summary>
  /// Kept here so the stream's callbacks stay reachable as long as the nozzle.
  /// </summary>
  private StreamFile sf;

  internal CSharpInputNozzle(System.IO.Stream stream) : this(new StreamFile(stream)) {
  }

  private CSharpInputNozzle(StreamFile sf) : base(PDFLPINVOKE.new_CSharpInputNozzle(CDotNetStreamFile.getCPtr(sf)), true) {
    if (PDFLPINVOKE.SWIGPendingException.Pending) throw PDFLPINVOKE.SWIGPendingException.Retrieve();
    this.sf = sf;
  }
}

}
