/*
 * Records the outcome of comparing one pair of XML elements: the two flattened element strings,
 * the children removed, added or modified, and, for the top level only, the two file paths. IsSame
 * is true only when the strings match and all three child lists are empty. DumpXmlNodes renders
 * this into an XMLCompareRoot element and recurses into each modified child. For the AWS type, a
 * string difference is marked ignorable when the only differing tokens are numbers; this mark only
 * adds a note to the output and never changes IsSame.
 */
using System;
using System.Collections.Generic;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
    public class CPXmlCompareResult : ICompareResult
    {
        public List<XmlElementDetail> RemovedElements = new List<XmlElementDetail>();
        public List<XmlElementDetail> AddedElements = new List<XmlElementDetail>();
        public List<CPXmlCompareResult> ModifiedElements = new List<CPXmlCompareResult>();
        XmlElementDetail m_baseDetail = null;
        XmlElementDetail m_refDetail = null;
        string m_baseFile = "";
        string m_refFile = "";
        internal string BaseElementString = "";
        internal string RefElementString = "";
        /// <summary>
        /// Both constructors overwrite this default.
        /// </summary>
        CPXmlCompare.XmlType m_xmlType = CPXmlCompare.XmlType.AWS;


        /// <summary>
        /// Top-level constructor that keeps the file paths. Nested results use the other
        /// constructor and leave the paths empty, so DumpXmlNodes writes no file attributes for
        /// them.
        /// </summary>
        internal CPXmlCompareResult(string baseFile, string refFile, XmlElementDetail baseDetail, XmlElementDetail refDetail, CPXmlCompare.XmlType type)
        {
            m_baseFile = baseFile;
            m_refFile = refFile;
            m_baseDetail = baseDetail;
            m_refDetail = refDetail;
            m_xmlType = type;
        }
        public CPXmlCompareResult(XmlElementDetail baseDetail, XmlElementDetail refDetail, CPXmlCompare.XmlType type)
        {
            m_baseDetail = baseDetail;
            m_refDetail = refDetail;
            m_xmlType = type;
        }

        /// <summary>
        /// The return value is plain string equality. The ignorable flag is worked out only for AWS
        /// and is always false for other types.
        /// </summary>
        bool isBaseTextSame(out bool ignorable)
        {
            if (m_xmlType == CPXmlCompare.XmlType.AWS)
            {
                ignorable = isStringDifIgnorable(BaseElementString, RefElementString);
            }
            else
            {
                ignorable = false;
            }
            return BaseElementString == RefElementString;
        }

        /// <summary>
        /// Splits both strings on spaces and commas and pairs the tokens by position. For example,
        /// tokens "10" and "12" from values "10,20" and "12,20" are both numbers and differ, so the
        /// result is true. A differing non-numeric pair such as "Button" against "Label" gives
        /// false, as do equal strings or different token counts.
        /// </summary>
        private bool isStringDifIgnorable(string BaseElementString, string RefElementString)
        {
            if (BaseElementString.Equals(RefElementString))
            {
                return false;
            }
            string[] separators = new string[] { " ", "," };
            string[] steps1 = BaseElementString.Split(separators, StringSplitOptions.None);
            string[] steps2 = RefElementString.Split(separators, StringSplitOptions.None);
            if (steps1.Length != steps2.Length)
            {
                return false;
            }
            bool hasDif = false;
            for (int i = 0; i < steps1.Length;i++)
            {
                string element1 = steps1[i].Trim();
                string element2 = steps2[i].Trim();
                if (!element1.Equals(element2))
                {
                    double number1;
                    double number2;
                    bool isANumber1 = double.TryParse(element1, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out number1);
                    bool isANumber2 = double.TryParse(element2, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out number2);
                    if (isANumber1 != isANumber2)
                    {
                        return false;
                    }
                    if (!isANumber1)
                    {
                        return false;
                    }
                    // Tokens that differ as text but parse to the same number, such as "1.0" and
                    // "1", do not count. If those are the only differences, the result is false.
                    if(number1!=number2)//both are numbers
                    {
                        hasDif = true;
                    }
                }
            }
            return hasDif;
        }

        public bool IsSame()
        {
            bool ignorable = false;
            if (!isBaseTextSame(out ignorable))
            {
                return false;
            }
            if (RemovedElements.Count > 0)
            {
                return false;
            }
            if (AddedElements.Count > 0)
            {
                return false;
            }
            if (ModifiedElements.Count > 0)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Always returns a one-element array. Paths are lowercased, and the element names of both
        /// sides go into attributes when present. Identical elements collapse to "Same!". Otherwise
        /// the output holds the two strings if they differ, the names of added and removed
        /// children, and the recursive dumps of the modified children.
        /// </summary>
        public XmlNode[] DumpXmlNodes(XmlDocument document)
        {
            XmlElement root = document.CreateElement("XMLCompareRoot");
            if (!m_baseFile.Equals(string.Empty))
            {
                root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFile", m_baseFile.ToLower()));
            }
            if (!m_refFile.Equals(string.Empty))
            {
                root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ModifiedFile", m_refFile.ToLower()));
            }
            if (m_baseDetail != null)
            {
                root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseElement", m_baseDetail.Name));
            }
            if (m_refDetail != null)
            {
                root.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ModifiedElement", m_refDetail.Name));
            }
            
            if (IsSame())
            {
                root.InnerText = "Same!";
                return new XmlNode[] { root };
            }

            bool ignorable = false;
            if (!isBaseTextSame(out ignorable))
            {
                XmlNode modElements = document.CreateElement("ModifiedElement");
                if (ignorable)
                {
                    modElements.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Comments", "Ignorable due to control size dif"));
                }
                modElements.AppendChild(XmlUtility.CreateXmlNode(document, "Base", this.BaseElementString));
                modElements.AppendChild(XmlUtility.CreateXmlNode(document, "Modified", this.RefElementString));
                root.AppendChild(modElements);
            }
            if (AddedElements.Count > 0)
            {
                XmlNode addedElements = document.CreateElement("AddedElements");
                root.AppendChild(addedElements);
                foreach (XmlElementDetail detail in AddedElements)
                {
                    XmlNode addedXmlNode = XmlUtility.CreateXmlNode(document, "Elements", detail.Name);
                    addedElements.AppendChild(addedXmlNode);
                }
            }
            if (RemovedElements.Count > 0)
            {
                XmlNode removedElements = document.CreateElement("RemovedElements");
                root.AppendChild(removedElements);
                foreach (XmlElementDetail detail in RemovedElements)
                {
                    XmlNode removedXmlNode = XmlUtility.CreateXmlNode(document, "Elements", detail.Name);
                    removedElements.AppendChild(removedXmlNode);
                }
            }
            if (ModifiedElements.Count > 0)
            {
                XmlNode modifiedElements = document.CreateElement("ModifiedElements");
                // Nesting depth follows the depth of the changed branches in the compared trees.
                foreach (CPXmlCompareResult detail in ModifiedElements)
                {

                    foreach (XmlNode xmlNode in detail.DumpXmlNodes(document))
                    {
                        modifiedElements.AppendChild(xmlNode);
                    }
                }
                root.AppendChild(modifiedElements);
            }
            return new XmlNode[] { root };
        }
    }
}
