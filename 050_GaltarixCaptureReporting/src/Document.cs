/*
 * Wraps a reporting document so that index fields and pages can be attached to it and its
 * properties set through to the reporting object.
 */
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class Document : IDocument
  {
    internal Galtarix.Reporting.Integration.IDocument Implementation;

    internal Document(Galtarix.Reporting.Integration.IDocument item)
    {
      Implementation = item;
    }

    /// <summary>
    /// The field is appended to the document's field list, and the returned IndexField wraps that
    /// same object.
    /// </summary>
    public IIndexField AddField(string name, string value)
    {
      var field = Galtarix.Reporting.Integration.Reporting.CreateField(name, value);
      Implementation.Fields.Add(field);
      return new IndexField(field);
    }

    public IPage AddPage(string id)
    {
      // The page id is normalised, and only that id string is added to the document's page list;
      // renaming the returned Page later does not change the id already recorded.
      var page = Galtarix.Reporting.Integration.Reporting.CreatePage(CaptureObjectId.Format(id));
      Implementation.Pages.Add(page.Id);
      return new Page(page);
    }

    public string Id
    {
      get { return Implementation.Id; }
      set { Implementation.Id = CaptureObjectId.Format(value); }
    }

    public string DocumentClassName
    {
      get { return Implementation.Class; }
      set { Implementation.Class = value; }
    }

    public string FormTypeName
    {
      get { return Implementation.FormType; }
      set { Implementation.FormType = value; }
    }

    public int FormIdConfidence
    {
      get { return Implementation.Confidence; }
      set { Implementation.Confidence = value; }
    }

    public bool IsFormIdConfident
    {
      get { return Implementation.IsConfident; }
      set { Implementation.IsConfident = value; }
    }

    public bool IsCompleted
    {
      get { return Implementation.IsCompleted; }
      set { Implementation.IsCompleted = value; }
    }
  }
}
