// Stand-in for the image compression engine's settings (Galtarix.Evrs, not in the project): the
// values that part 054 sets. The stand-in reads PdfA; the others tune compression it doesn't do.
namespace Galtarix.Evrs
{
    public class CompressionSettings
    {
        public bool PictureDetection { get; set; }
        public int PictureQuality { get; set; }
        public int BackgroundQuality { get; set; }
        public int Sensitivity { get; set; }
        public bool WhiteBalance { get; set; }
        public double Jbig2Quality { get; set; }
        public double Jbig2Weight { get; set; }
        public bool UseJbig2 { get; set; }
        public bool UseJp2ForLr { get; set; }
        public bool UseJp2ForPictures { get; set; }
        public bool PdfA { get; set; }
    }
}
