/*
 * Builds the document list that BatchSession.Close passes to the reporting layer.
 */
using System.Collections.Generic;
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{ 
  public class DocumentCollection : IDocumentCollection
  {
    internal List<Galtarix.Reporting.Integration.IDocument> Implementation = new List<Galtarix.Reporting.Integration.IDocument>();

    public IDocument AddDocument(string id)
    {
      // The id is passed unformatted here, unlike in the Document.Id setter.
      var obj = Galtarix.Reporting.Integration.Reporting.CreateDocument(id);
      Implementation.Add(obj);
      return new Document(obj);
    }
  }
}
