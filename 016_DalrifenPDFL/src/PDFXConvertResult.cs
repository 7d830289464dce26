namespace Dalrifen.PDFL {

/// <summary>
/// The document that CloneAsPDFXDocument made, with the save flags that it must be saved with.
/// </summary>
public class PDFXConvertResult {
  internal PDFXConvertResult(Document pdfxDocument, SaveFlags pdfxSaveFlags) {
    PDFXDocument = pdfxDocument;
    PDFXSaveFlags = pdfxSaveFlags;
  }

  public Document PDFXDocument { get; }

  public SaveFlags PDFXSaveFlags { get; }
}

}
