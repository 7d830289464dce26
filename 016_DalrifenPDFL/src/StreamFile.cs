namespace Dalrifen.PDFL {

/// <summary>
/// Hands a managed stream to the native library: each override below is called back through the
/// CDotNetStreamFile director. The stream is neither closed nor disposed here.
/// </summary>
internal class StreamFile : CDotNetStreamFile {
  private readonly System.IO.Stream stream;

  internal StreamFile(System.IO.Stream stream) {
    this.stream = stream;
  }

  /// <summary>
  /// Reads until count bytes are in or the stream ends, so a short result means end of stream.
  /// </summary>
  public override byte[] read(uint count) {
    byte[] buffer = new byte[count];
    int total = 0;
    int n;
    while (total < buffer.Length && (n = stream.Read(buffer, total, buffer.Length - total)) > 0) {
      total += n;
    }
    if (total < buffer.Length) {
      global::System.Array.Resize(ref buffer, total);
    }
    return buffer;
  }

  public override void write(byte[] arg0) {
    stream.Write(arg0, 0, arg0.Length);
  }

  public override ulong endOfFile() {
    return (ulong)stream.Length;
  }

  public override void seek(ulong pos) {
    stream.Seek((long)pos, System.IO.SeekOrigin.Begin);
  }

  public override ulong position() {
    return (ulong)stream.Position;
  }
}

}
