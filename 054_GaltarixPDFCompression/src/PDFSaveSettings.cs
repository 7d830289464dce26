/*
 * Plain holder for the save option that asks for PDF/A conversion; the flag starts true until a
 * caller changes it.
 */
namespace Galtarix.PDFCompression
{
    public class PDFSaveSettings : IPDFSaveSettings
    {
        public bool PDFAConversion
        {
            get
            {
                return m_bPDFAConvertion;
            }
            set
            {
                m_bPDFAConvertion = value;
            }
        }

        private bool m_bPDFAConvertion = true;
    }
}
