/*
 * Wraps StringWriter so its Encoding property reports the encoding given to the constructor, not
 * StringWriter's default.
 */
using System.IO;
using System.Text;

namespace Galtarix.McVrsIPHndlr
{
  public class StringWriterWithEncoding : StringWriter
  {
    private Encoding encoding;
 
    public StringWriterWithEncoding(Encoding encoding)
    {
      this.encoding = encoding;
    }
 
    /// <summary>
    /// Null passed to the constructor is not checked and is returned here as is.
    /// </summary>
    public override Encoding Encoding
    {
      get { return encoding; }
    }
  }
}
