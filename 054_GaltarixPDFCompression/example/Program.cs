// The README example: what a PDF module does with part 054. It creates the compressor (the COM
// class "Galtarix.PDFCompression"; there is no COM under Mono, so it is made directly), compresses a PDF file to a file and, through the manipulator, adds the pages of a
// second PDF, removes the first page, names the document and saves it as a new file.
// Usage: PdfModuleExample <library folder> <in.pdf> <other.pdf> <out folder>
using System;
using System.IO;
using Galtarix.PDFCompression;

internal static class Program
{
    private static int Main(string[] args)
    {
        IPDFCompressor compressor = new PDFCompressor();
        compressor.Initialize(args[0]);

        IPDFCompressionSettings settings = compressor.CreatePDFCompressionSettings();
        string compressed = Path.Combine(args[3], "compressed.pdf");
        File.Delete(compressed);
        int pages;
        try
        {
            pages = compressor.CompressPDF(args[1], compressed, settings);
        }
        catch (Exception)
        {
            Console.WriteLine("CompressPDF failed: {0}", compressor.GetLastErrorMessage());
            return 1;
        }
        if (!File.Exists(compressed))
        {
            Console.WriteLine("CompressPDF wrote nothing: {0} is no PDF that the library opens", args[1]);
            return 1;
        }
        Console.WriteLine("CompressPDF: {0} page(s) compressed, {1} -> {2} bytes", pages, new FileInfo(args[1]).Length, new FileInfo(compressed).Length);

        IPDFManipulator manipulator = compressor.CreatePDFManipulator();
        manipulator.OpenPDF(args[1]);
        Console.WriteLine("OpenPDF: {0} page(s), PDF/A {1}", manipulator.PageCount, manipulator.IsPDFA);
        Console.WriteLine("InsertPages: {0}", manipulator.InsertPages(manipulator.PageCount - 1, args[2], 0, 0));
        Console.WriteLine("RemovePages: {0}", manipulator.RemovePages(0, 1));
        manipulator.AddCustomProperty("Batch", "0001");
        string edited = Path.Combine(args[3], "edited.pdf");
        manipulator.SaveTo(edited);
        manipulator.ClosePDF();
        manipulator.OpenPDF(edited);
        Console.WriteLine("SaveTo: {0} with {1} page(s)", edited, manipulator.PageCount);
        manipulator.ClosePDF();
        compressor.Dispose();
        return 0;
    }
}
