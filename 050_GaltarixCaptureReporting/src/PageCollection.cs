/*
 * Collects loose pages for BatchSession.Close and supplies page-id lists to BatchEditSession.
 */
using System.Collections.Generic;
using System.Linq;
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{ 
  public class PageCollection : IPageCollection
  {
    internal List<Galtarix.Reporting.Integration.IPage> Implementation = new List<Galtarix.Reporting.Integration.IPage>();

    public List<string> PageIds
    {
      // Builds a new list on every read, so changing that list does not affect the collection.
      get { return Implementation.Select(i => i.Id).ToList(); }
    }

    public IPage AddPage(string id)
    {
      // The id is stored as given, without braced-GUID formatting.
      var obj = Galtarix.Reporting.Integration.Reporting.CreatePage(id);
      Implementation.Add(obj);
      return new Page(obj);
    }
  }
}
