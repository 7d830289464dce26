namespace Dalrifen.PDFL {

/// <summary>
/// The document that CloneAsPDFADocument made, with the save flags that it must be saved with.
/// </summary>
public class PDFAConvertResult {
  internal PDFAConvertResult(Document pdfaDocument, SaveFlags pdfaSaveFlags) {
    PDFADocument = pdfaDocument;
    PDFASaveFlags = pdfaSaveFlags;
  }

  public Document PDFADocument { get; }

  public SaveFlags PDFASaveFlags { get; }
}

}
