/*
 * Extends DLDocument with two checks: whether any image in the open document is encoded with the
 * JPXDecode or the JBIG2Decode stream filter. CheckFilter walks every page's content, and
 * CheckFilterInElement descends into containers, groups and forms. For each image,
 * CheckFilterInPDFDict finds the Filter entry, and CheckFilterInPDFObject matches its value
 * against the name. Each loop stops at the first match, so the result is true as soon as one image
 * qualifies.
 */
using Dalrifen.PDFL;
using System;

namespace Galtarix.PDFCompression
{
    internal class MockDLDocument : DLDocument
    {
        public MockDLDocument(string strPDFPath)
            : base(strPDFPath)
        {
        }

        public bool UseJPG2KFilter => CheckFilter("JPXDecode");

        public bool UseJBIG2Filter => CheckFilter("JBIG2Decode");

        private bool CheckFilter(string strFilter)
        {
            bool result = false;
            // A document that is not open, or has no pages, gives false.
            if (IsOpened)
            {
                for (int pageNum = 0; !result && pageNum < PageCount; pageNum++)
                {
                    // Each page is disposed after its elements are scanned, even when a match ends
                    // the loop early.
                    using (var page = m_oDocument.GetPage(pageNum))
                    {
                        for (int i = 0; !result && i < page.Content.NumElements; ++i)
                        {
                            result = CheckFilterInElement(page.Content.GetElement(i), strFilter);
                        }
                    }
                }
            }

            return result;
        }

        private bool CheckFilterInElement(Element oElement, string strFilter)
        {
            bool result = false;
            // Any element that is neither a content holder nor an image gives false.
            if (oElement is Container || oElement is Group || oElement is Form)
            {
                Content content = null;
                if (oElement is Container)
                {
                    content = (oElement as Container).Content;
                }
                else if (oElement is Group)
                {
                    content = (oElement as Group).Content;
                }
                else
                {
                    content = (oElement as Form).Content;
                }

                for (int i = 0; !result && i < content.NumElements; i++)
                {
                    result = CheckFilterInElement(content.GetElement(i), strFilter);
                }
            }
            else if (oElement is Dalrifen.PDFL.Image)
            {
                result = CheckFilterInPDFDict((oElement as Dalrifen.PDFL.Image).Stream.Dict, strFilter);
            }

            return result;
        }

        private bool CheckFilterInPDFDict(Dalrifen.PDFL.PDFDict oPdfDict, string strFilter)
        {
            bool result = false;
            foreach (PDFObject key in oPdfDict.Keys)
            {
                if (key is PDFName)
                {
                    string strKeyName = (key as PDFName).Value;
                    // A key spelled Filter in any case is checked, and the first match ends the
                    // scan.
                    if (string.Compare(strKeyName, "Filter", ignoreCase: true) == 0)
                    {
                        result = CheckFilterInPDFObject(oPdfDict.Get(key as PDFName), strFilter);
                        if (result)
                        {
                            break;
                        }
                    }
                }
            }

            return result;
        }

        private bool CheckFilterInPDFObject(PDFObject oPdfObject, string strFilter)
        {
            bool result = false;
            if (oPdfObject is PDFArray)
            {
                PDFArray oArray = (oPdfObject as PDFArray);
                // Each array element's string form is searched, ignoring case, inside the loop's
                // iterator clause; result is set only where IndexOf returns more than zero.
                for (int i = 0; !result && i < oArray.Length; result = oArray.Get(i).ToString().IndexOf(strFilter, StringComparison.OrdinalIgnoreCase) > 0, i++)
                {
                }
            }
            else if (oPdfObject is PDFName)
            {
                // A single name must equal the filter after trimming, ignoring case, so a longer
                // name that merely contains it does not match.
                result = string.Compare((oPdfObject as PDFName).Value.Trim(), strFilter, ignoreCase: true) == 0;
            }

            return result;
        }
    }
}
