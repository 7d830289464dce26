/*
 * Wraps a reporting page; setting Id stores it as braced GUID text and throws on a non-GUID value.
 */
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class Page : IPage
  {
    internal Galtarix.Reporting.Integration.IPage Implementation;

    internal Page(Galtarix.Reporting.Integration.IPage item)
    {
      Implementation = item;
    }

    public string Id
    {
      get { return Implementation.Id; }
      set { Implementation.Id = CaptureObjectId.Format(value); }
    }
  }
}
