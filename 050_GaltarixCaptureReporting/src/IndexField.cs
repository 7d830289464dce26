/*
 * Wraps a reporting index field and passes each property straight through with no checks or
 * conversion; ConfidentCharacters is backed by the reporting member ConfidentChars.
 */
using Galtarix.Reporting.Integration;
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class IndexField : IIndexField
  {
    internal IField Implementation;

    /// <summary>
    /// Unlike the other wrappers, the constructor is public, so code outside the assembly can wrap
    /// an existing reporting field.
    /// </summary>
    public IndexField(IField @field)
    {
      Implementation = @field;
    }

    public string Name
    {
      get { return Implementation.Name; }
      set { Implementation.Name = value; }
    }

    public string Value
    {
      get { return Implementation.Value; }
      set { Implementation.Value = value; }
    }

    public int RowId
    {
      // RowId and the other numeric values are stored as given; no range is enforced here.
      get { return Implementation.RowId; }
      set { Implementation.RowId = value; }
    }

    public int KeyStrokes
    {
      get { return Implementation.KeyStrokes; }
      set { Implementation.KeyStrokes = value; }
    }

    public bool IsValid
    {
      get { return Implementation.IsValid; }
      set { Implementation.IsValid = value; }
    }

    public int Confidence
    {
      get { return Implementation.Confidence; }
      set { Implementation.Confidence = value; }
    }

    public int ConfidentCharacters
    {
      get { return Implementation.ConfidentChars; }
      set { Implementation.ConfidentChars = value; }
    }
  }
}
