/*
 * Loads two XML files into trees of XmlElementDetail and diffs them element by element, returning
 * a CPXmlCompareResult tree. Compare parses both files in full with readXmlFiles, which uses a
 * stack of open elements and onNodeElement to attach each new element to its parent.
 * compareXmlElement then walks both trees in step, reducing each element to one string through
 * getStringOfElement and matching children purely by index. Children present only in the base
 * become removed, children present only in the reference become added, and differing children at
 * the same index become nested results. The XmlType chosen at construction decides which
 * attributes are left out of the element strings.
 */
using System;
using System.Xml;
using System.Collections.Generic;



namespace Autodesk.AutoCAD.ADMigrator
{
    public class CPXmlCompare : ICompare
    {
        /// <summary>
        /// Picks the attributes that getStringOfElement leaves out: AWS drops UID, ATC drops the
        /// two universal date-time attributes, and Normal keeps every attribute. CPXmlCompareResult
        /// also checks for AWS to flag numeric-only differences.
        /// </summary>
        public enum XmlType
        {
            Normal,
            AWS,
            ATC
        }
        string m_baseFile;
        string m_refFile;
        XmlType m_xmlType;
        public CPXmlCompare(string baseFile, string refFile, XmlType xmlType)
        {
            this.m_baseFile = baseFile;
            this.m_refFile = refFile;
            m_xmlType = xmlType;
        }

        

        /// <summary>
        /// Both files are parsed completely before any comparing starts. Only the top-level result
        /// is built with the file names.
        /// </summary>
        public ICompareResult Compare()
        {
            XmlElementDetail baseXmlDetail = readXmlFiles(m_baseFile);
            XmlElementDetail refXmlDetail = readXmlFiles(m_refFile);
            return compareXmlElement(baseXmlDetail, refXmlDetail, true);
        }

        string getStringOfElement(XmlElementDetail element)
        {
            // Element equality rests entirely on this string. The same attributes written in a
            // different order therefore count as a modification.
            string result = "Name: " + element.Name + " Text: " + element.Text + "CData: " + element.CData;
            foreach (XmlAttributeDetail attribute in element.Attributes)
            {
                if (m_xmlType == XmlType.AWS && attribute.Name == "UID")
                {
                    continue;
                }
                if (m_xmlType == XmlType.ATC &&
                    (attribute.Name == "modifiedUniversalDateTime" ||
                    attribute.Name == "createdUniversalDateTime"))
                {
                    continue;
                }
                result += "Attribute: " + attribute.Name + " Value: " + attribute.Value + " ";
            }
            return result;
        }
        /// <summary>
        /// Children are paired by position and not by name. For example, base [A,B,C] against ref
        /// [A,X] compares A with A and B with X recursively, then records C as removed. Against ref
        /// [A,B,C,D], D is recorded as added. An element inserted near the front shifts every later
        /// pair, so each later pair shows up as modified.
        /// </summary>
        CPXmlCompareResult compareXmlElement(XmlElementDetail baseElement, XmlElementDetail refElement, bool root)
        {
            CPXmlCompareResult result;
            if (root)
            {
                result = new CPXmlCompareResult(m_baseFile, m_refFile, baseElement, refElement, m_xmlType);
            }
            else
            {
                result = new CPXmlCompareResult(baseElement, refElement, m_xmlType);
            }
            result.BaseElementString = getStringOfElement(baseElement);
            result.RefElementString = getStringOfElement(refElement);
            for (int i = 0; i < baseElement.SubElements.Count; i++)
            {
                XmlElementDetail baseSubDetail = baseElement.SubElements[i];
                if (i < refElement.SubElements.Count)
                {
                    XmlElementDetail refSubDetail = refElement.SubElements[i];
                    CPXmlCompareResult subResult = compareXmlElement(baseSubDetail, refSubDetail, false);
                    // Only differing children are kept, so the result tree holds just the branches
                    // that changed.
                    if (!subResult.IsSame())
                    {
                        result.ModifiedElements.Add(subResult);
                    }
                }
                else//no ref node in current index position
                {
                    result.RemovedElements.Add(baseSubDetail);
                }
            }
            for (int i = baseElement.SubElements.Count; i < refElement.SubElements.Count; i++)
            {
                result.AddedElements.Add(refElement.SubElements[i]);
            }
            return result;
        }

        /// <summary>
        /// Returns the index of the first candidate whose full recursive comparison is the same, or
        /// -1 if none is. Each candidate costs a complete subtree comparison.
        /// </summary>
        int findElementByAll(XmlElementDetail element, List<XmlElementDetail> elements)
        {
            for (int i = 0; i < elements.Count; i++)
            {
                XmlElementDetail xd = elements[i];
                if (compareXmlElement(element, xd, false).IsSame())
                {
                    return i;
                }
            }
            return -1;
        }
        /// <summary>
        /// Matches on XmlElementDetail.ToString equality and returns the first matching index, or
        /// -1.
        /// </summary>
        static int findElementByBaseStr(XmlElementDetail detail, List<XmlElementDetail> refDetails)
        {
            for (int i = 0; i < refDetails.Count; i++)
            {
                if (refDetails[i].ToString() == detail.ToString())
                {
                    return i;
                }
            }
            return -1;
        }

        /// <summary>
        /// The DTD is prohibited and the resolver is null, so no external DTD or entity is fetched
        /// while parsing. The stack holds the chain of currently open non-empty elements. The
        /// element returned as root has no parent.
        /// </summary>
        XmlElementDetail readXmlFiles(string fileName)
        {
            XmlTextReader reader = new XmlTextReader(fileName);
            reader.DtdProcessing = DtdProcessing.Prohibit;
            reader.XmlResolver = null;
            Stack<XmlElementDetail> stack = new Stack<XmlElementDetail>();
            XmlElementDetail root = null;
            while (reader.Read())
            {
                switch (reader.NodeType)
                {
                    case XmlNodeType.Element:
                        XmlElementDetail inputRoot = onNodeElement(reader, stack);
                        if (inputRoot != null)
                        {
                            if (root != null)
                            {
                                // A second element that arrives while the stack is empty becomes
                                // another top-level element, which aborts the parse.
                                throw new InvalidProgramException("More than 2 root elements.");
                            }
                            root = inputRoot;
                        }
                        break;
                    case XmlNodeType.Text:
                        if (stack.Count > 0)
                        {
                            // Text is assigned and not appended. If text is split by child
                            // elements, only the last run is kept. The same holds for CDATA below.
                            stack.Peek().Text = reader.Value;
                        }
                        break;
                    case XmlNodeType.EndElement:
                        // Empty elements such as <a/> are never pushed and yield no EndElement, so
                        // push and pop stay balanced.
                        stack.Pop();
                        break;
                    case XmlNodeType.CDATA:
                        if (stack.Count > 0)
                        {
                            stack.Peek().CData = reader.Value;
                        }
                        break;
                    // these node types we are not handle it.
                    case XmlNodeType.Attribute:
                    case XmlNodeType.Comment:
                    case XmlNodeType.ProcessingInstruction:
                    case XmlNodeType.Whitespace:
                    case XmlNodeType.SignificantWhitespace:
                    case XmlNodeType.XmlDeclaration:
                        break;
                    case XmlNodeType.None:
                    case XmlNodeType.EntityReference:
                    case XmlNodeType.Entity:
                    case XmlNodeType.Document:
                    case XmlNodeType.DocumentType:
                    case XmlNodeType.DocumentFragment:
                    case XmlNodeType.Notation:
                    case XmlNodeType.EndEntity:
                    // Any node type not handled above aborts the whole comparison with an
                    // exception.
                    default:
                        throw new NotImplementedException("xml error");
                }// end swich..

            } // end while..
            return root;

        }

        /// <summary>
        /// Creates the element for the reader's current node and adds it to the parent on top of
        /// the stack. It returns the element only when the stack was empty, meaning it is a
        /// top-level element; otherwise it returns null.
        /// </summary>
        static XmlElementDetail onNodeElement(XmlTextReader reader, Stack<XmlElementDetail> stack)
        {
            XmlElementDetail root = null;
            XmlElementDetail element = new XmlElementDetail(reader.Name);
            if (stack.Count > 0)
            {
                stack.Peek().SubElements.Add(element);
            }
            else//stack is empty;
            {
                root = element;
            }
            // Only non-empty elements wait for an EndElement, so only they are pushed.
            if (!reader.IsEmptyElement)
            {
                stack.Push(element);
            }

            if (reader.HasAttributes)
            {
                for (int i = 0; i < reader.AttributeCount; i++)
                {
                    reader.MoveToAttribute(i);
                    element.Attributes.Add(new XmlAttributeDetail(reader.Name, reader.Value));
                }
            }
            return root;
        }
    }
}
