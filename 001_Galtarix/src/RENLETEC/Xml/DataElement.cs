using System;
using System.IO;
using System.Collections;
using System.Xml;
using System.Xml.Schema;
using Galtarix.RENLETEC.Error;
using Galtarix.DorvolinFileSys;
using System.Collections.Generic;
using System.Text;
using System.Runtime.CompilerServices;

namespace Galtarix.RENLETEC.Xml {
    /// <summary>
    /// This class is a simple wrapper for the 'System.Xml.XmlElement' 
    /// class.
    /// </summary>
    [CLSCompliant(true)]
    public class DataElement : ICloneable {
        private const int c_nMaxByteValue = 255;
        private const int c_nBinaryAttrRadix = 16;
        private const int c_nCharsPerByte = 2;

        /// <summary>
        /// Initial valid value for specifying the date/time format used in
        /// serializing/deserializing DateTime object values
        /// </summary>
        private static string m_strDateFormatter = "yyyy-MM-dd HH\\:mm\\:ss";

        /// <summary>
        /// Format used in date/time format used for serializing/deserializing
        /// to higher level of precision, that is, milliseconds.
        /// </summary>
        private static string m_strDateFormatterMs = "yyyy-MM-dd HH\\:mm\\:ss.fff";

        /// <summary>
        /// Reference to the XML document which contains this element.
        /// </summary>
        /// <remarks>
        /// 'null' indicates that this instance contains a null element.
        /// </remarks>
        private XmlDocument m_oXmlDoc;

        /// <summary>
        /// Reference to the XML element that we are wrapping.
        /// </summary>
        /// <remarks>
        /// 'null' indicates that this instance contains a null element.
        /// </remarks>
        private XmlElement m_oXmlElement;

        /// <summary>
        /// Base string used for URLs if DTD validation is done
        /// </summary>
        private string m_strDtdPath;

        /// <summary>
        /// Used to get date format defined for this Data Element
        /// </summary>
        /// <returns></returns>
        public static string GetDateFormat()
        {
            return DataElement.m_strDateFormatter;
        }

        /// <summary>
        /// Used to set the date format for this data Element
        /// </summary>
        /// <param name="strFormat"></param>
        public static void SetDateFormat(string strFormat)
        {
            DataElement.m_strDateFormatter = strFormat;
        }

        /// <summary>
        /// Retrieves the set value of the date/time format with millisecond precision
        /// </summary>
        /// <returns>The string format used to serialize and deserialize date/time values
        /// with millisecond date
        /// </returns>
        public static string GetDateFormatMilliseconds()
        {
            return m_strDateFormatterMs;
        }

        /// <summary>
        /// Validation event handler used during XML reads
        /// </summary>
        private static void XmlValidationHandler(object sender, ValidationEventArgs args)
        {
            // Throw the exception
            throw new XmlException(args.Message, args.Exception);
        }

        // Default constructor
        public DataElement() : this(null, null, null)
        {
        }

        /// <summary>
        /// This constructor constructs an element using the element name passed in.  
        /// The XML that wraps the element name is ignored.
        /// </summary>
        /// <remarks>
        /// This constructor is provided to insulate callers from XML header 
        /// and footer information.  Callers simply pass in the element 
        /// name, not any wrapping XML.
        /// </remarks>
        /// <param name="strElementName">The name of the element to create.</param>
        public DataElement(string strElementName)
        {
            string strXml = "<" + strElementName + "/>";
            try
            {
                SetXmlString(strXml);
            }
            catch {}
        }

        /// <summary>
        /// This constructor est xmlDocument and xmlElement to the passed document and element.
        /// </summary>
        /// <param name="oXmlDoc">The XmlDocument to be used.</param>
        /// <param name="oXmlElement">The XmlElement to be used within the oXmlDoc.</param>
        /// <param name="strDtdPath">URL path to DTD</param>
        protected internal DataElement(XmlDocument oXmlDoc, XmlElement oXmlElement, string strDtdPath)
        {
            m_oXmlDoc = oXmlDoc;
            m_oXmlElement = oXmlElement;
            m_strDtdPath = strDtdPath;
        }

        /// <summary>
        /// This method loads the given XML file and performs DTD validation.
        /// </summary>
        /// <param name="strXmlFile">The file from which the XML should be read.</param>
        public virtual void LoadFromFile(String strXmlFile)
        {
            LoadFromFile(strXmlFile, ValidationType.DTD);
        }

        /// <summary>
        /// This method loads the given XML file and performs the desired validation given the enumerated
        /// value requested.
        /// </summary>
        /// <param name="strXmlFile">The file from which the XML should be read.</param>
        /// <param name="eValidationType">Specifies the type of validation to perform during XML file read.</param>
        public virtual void LoadFromFile(String strXmlFile, ValidationType eValidationType)
        {
            if (eValidationType == ValidationType.None)
            {
                // Parse the DTD without resolving any external references
                XmlReaderSettings xrSettings = new XmlReaderSettings();
                xrSettings.DtdProcessing = DtdProcessing.Parse;
                xrSettings.XmlResolver = null;
                using (XmlReader xmlReader = XmlReader.Create(strXmlFile, xrSettings))
                {
                    m_oXmlDoc = new XmlDocument();
                    m_oXmlDoc.PreserveWhitespace = false;
                    m_oXmlDoc.Load(xmlReader);
                }
            }
            else
            {
                XmlReader xmlReader = null;

                // Allow for system contention for the file.
                DorvolinRobustFilesystem robustFilesystem = new DorvolinRobustFilesystemClass();
                robustFilesystem.OperationStart(strXmlFile, "");
                // Perform the operation until we are done or a fatal error has occurred.
                do
                {
                    try
                    {
                        FileInfo fIFile = new FileInfo(strXmlFile);
                        // Read the passed in file into the XML Doc
                        m_strDtdPath = new Uri(fIFile.Directory.FullName).AbsoluteUri;

                        if (!m_strDtdPath.EndsWith("/"))
                        {
                            m_strDtdPath += "/";
                        }

                        // Create a resolver to handle the URL references in the DTD
                        XmlUrlResolver resolver = new XmlUrlResolver();

                        // Use a validating reader
                        XmlReaderSettings settings = new XmlReaderSettings();
                        settings.XmlResolver = resolver;
                        settings.ValidationType = eValidationType;
                        settings.ValidationEventHandler += new System.Xml.Schema.ValidationEventHandler(XmlValidationHandler);
                        xmlReader = XmlReader.Create(new XmlTextReader(strXmlFile) { XmlResolver = new XmlUrlResolver() }, settings);

                        // Load the doc
                        m_oXmlDoc = new XmlDocument();
                        m_oXmlDoc.Load(xmlReader);
                    }
                    finally
                    {
                        if (xmlReader != null)
                        {
                            xmlReader.Close();
                        }
                    }
                }
                while (robustFilesystem.OperationNeedsRetry(true));
            }

            m_oXmlElement = m_oXmlDoc.DocumentElement;

            // Clean up if there is no document element
            if (m_oXmlElement == null)
            {
                DomCleanup();
            }
            return;
        }

        /// <summary>
        /// This method saves a Data Element to an Xml file.
        /// </summary>
        /// <param name="strXmlFile">File in which DataElement is to be saved</param>
        public virtual void Save(String strXmlFile)
        {
            bool bNeedsRetry = false;

            // Allow for system contention for the file.
            DorvolinRobustFilesystem robustFilesystem = new DorvolinRobustFilesystemClass();
            robustFilesystem.OperationStart("", strXmlFile);
            // Perform the operation until we are done or a fatal error has occurred.
            do
            {
                try
                {
                    m_oXmlDoc.Save(strXmlFile);
                    bNeedsRetry = false;
                }
                catch
                {
                    bNeedsRetry = robustFilesystem.OperationNeedsRetry(true);
                    if (!bNeedsRetry)
                    {
                        throw; // To maintain the stack trace
                    }
                }
            }
            while (bNeedsRetry);
        }

        public virtual void Delete()
        {
            XmlNode oParent = m_oXmlElement.ParentNode;
            if (oParent != null)
            {
                oParent.RemoveChild(m_oXmlElement);
            }
            DomCleanup();
        }

        /// <summary>
        /// This method deletes the given attribute.
        /// </summary>
        /// <param name="strAttributeName">Name of attribute to be deleted</param>
        public virtual void DeleteAttribute(string strAttributeName)
        {
            try
            {
                m_oXmlElement.RemoveAttribute(strAttributeName);
            }
            catch (Exception) { }
        }

        /// <summary>
        /// This method checks whether an Attribute exists
        /// </summary>
        /// <param name="strAttributeName">Name of attribute to be checked</param>
        /// <returns>true if the attribute exists, false if it does not</returns>
        public virtual bool AttributeExists(string strAttributeName)
        {
            return m_oXmlElement.HasAttribute(strAttributeName);
        }

        /// <summary>
        /// Overloads SetXmlString with the string, but with the DtdPath empty
        /// </summary>
        /// <param name="strXmlString"></param>
        public virtual void SetXmlString(string strXmlString)
        {
            SetXmlString(strXmlString, "");
        }

        /// <summary>
        /// This method sets the xmlDocument and xmlElement to the Document and Element defined by a string.
        /// </summary>
        /// <param name="strXmlString">The XML string which will represent the DataElement</param>
        /// <param name="strDtdPath">This indicates that Document Type Definition (DTD)
        /// validation should take place</param>
        public virtual void SetXmlString(string strXmlString, string strDtdPath)
        {
            m_strDtdPath = strDtdPath;

            // Start from a clean state
            DomCleanup();

            XmlReader xmlReader = null;
            try
            {
                // Parse string xml into doc and element
                m_oXmlDoc = new XmlDocument();

                // Allow for DTD Validation - but only if send in DTD Path
                if ((strDtdPath != null) && (strDtdPath.Length > 0))
                {
                    // Create a resolver to handle the URL references in the DTD
                    XmlUrlResolver resolver = new XmlUrlResolver();

                    // Use a validating reader
                    XmlReaderSettings settings = new XmlReaderSettings();
                    settings.XmlResolver = resolver;
                    settings.ValidationType = ValidationType.DTD;
                    settings.ValidationEventHandler += new System.Xml.Schema.ValidationEventHandler(XmlValidationHandler);

                    XmlParserContext context = new XmlParserContext(null, null, null, null, null, null, strDtdPath, null, XmlSpace.Default);
                    xmlReader = XmlReader.Create(new XmlTextReader(strXmlString, XmlNodeType.Document, context) { XmlResolver = new XmlUrlResolver() }, settings);
                    m_oXmlDoc.Load(xmlReader);
                }
                else
                {
                    m_oXmlDoc.LoadXml(strXmlString);
                }

                m_oXmlElement = m_oXmlDoc.DocumentElement;

                // Clean up if there is no document element
                if (m_oXmlElement == null)
                {
                    DomCleanup();
                }

                return;
            }
            catch (Exception e)
            {
                DomCleanup();
                throw e;
            }
            finally
            {
                if (xmlReader != null)
                {
                    xmlReader.Close();
                }
            }
        }

        /// <summary>
        /// This method returns the current containing XmlDocument as an xml-formatted string.
        /// </summary>
        /// <returns>The XML that describes this instance</returns>
        public virtual string GetXmlString()
        {
            return GetXmlString(true);
        }

        /// <summary>
        /// This method returns the current containing XmlDocument as an xml-formatted string.
        /// In addition, the caller can decide whether the XML prolog is included in the string.
        /// </summary>
        /// <param name="bPrologIncluded">Indicates whether the prolog should be included
        /// in the string</param>
        /// <returns>The XML that describes this instance</returns>
        public virtual string GetXmlString(bool bPrologIncluded)
        {
            StringBuilder sbDocument = new StringBuilder();
            if (bPrologIncluded)
            {
                sbDocument.Append("<?xml version=\"1.0\" standalone=");
                XmlDocumentType docType = m_oXmlElement.OwnerDocument.DocumentType;

                // The doctype names the document element, so only that element's string carries it.
                if ((docType != null) && (m_oXmlElement == m_oXmlElement.OwnerDocument.DocumentElement))
                {
                    if (docType.SystemId != null || docType.PublicId != null)
                    {
                        sbDocument.Append("\"no\"?>");
                    }
                    else
                    {
                        sbDocument.Append("\"yes\"?>");
                    }

                    sbDocument.Append(docType.OuterXml);
                }
                else
                {
                    sbDocument.Append("\"yes\"?>");
                }
            }

            return sbDocument.Append(m_oXmlElement.OuterXml).ToString();
        }

        /// <summary>
        /// This method builds and returns an enumerator that contains the 
        /// names of all of the attributes for the current XML element.
        /// </summary>
        /// <returns>An Enumerator of the attribute names.</returns>
        public virtual IEnumerator GetAttributeNames()
        {
            XmlAttributeCollection oAttrs = m_oXmlElement.Attributes;
            ArrayList oArray = new ArrayList(oAttrs.Count);
            for (int i = 0; i < oAttrs.Count; i++)
            {
                oArray.Add(oAttrs[i].Name);
            }

            return oArray.GetEnumerator();
        }

        /// <summary>
        /// This method is used to retrieve an attribute node by name.
        /// </summary>
        /// <param name="strAttrName">That name of the XML attribute node to find.</param>
        /// <returns>An XmlAttribute Type which would correspond to the attribute
        /// parameter that was passed in.</returns>
        public virtual XmlAttribute GetAttributeNode(String strAttrName)
        {
            return m_oXmlElement.GetAttributeNode(strAttrName);
        }

        /// <summary>
        /// This method returns the value of an attribute as a string.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <param name="strDefault">The value to return if the attribute does not exist.</param>
        /// <returns>The desired string value or the default.</returns>
        public virtual string GetStringAttribute(string strName, string strDefault)
        {
            if (!m_oXmlElement.HasAttribute(strName))
            {
                return strDefault;
            }
            return m_oXmlElement.GetAttribute(strName);
        }

        /// <summary>
        /// This methods overloads GetStringAttribute and returns the string with
        /// the default to be an empty string.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <returns>The string value desired or an empty string ("") if the name
        /// is not found.</returns>
        public virtual string GetStringAttribute(string strName)
        {
            return GetStringAttribute(strName, "");
        }

        /// <summary>
        /// This method sets a string attribute within the XML contained in the 
        /// current instance.
        /// </summary>
        /// <param name="strName">The name of the attribute to set.</param>
        /// <param name="strValue">The value to set the attribute to.</param>
        public virtual void SetStringAttribute(string strName, string strValue)
        {
            m_oXmlElement.SetAttribute(strName, strValue);
        }

        /// <summary>
        /// This method returns the value of a long attribute as a long.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <param name="lDefault">The value to return if the attribute is empty or missing.</param>
        /// <returns>The long value desired or the default if the name is not found.</returns>
        public virtual long GetLongAttribute(string strName, long lDefault)
        {
            string strResult = m_oXmlElement.GetAttribute(strName);
            if (strResult.Length != 0)
            {
                return long.Parse(strResult);
            }
            else return lDefault;
        }

        /// <summary>
        /// This methods overloads GetLongAttribute and returns the string with
        /// the default to be 0.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <returns>The long value desired or 0 if the name is not found.</returns>
        public virtual long GetLongAttribute(string strName)
        {
            return GetLongAttribute(strName, 0);
        }

        /// <summary>
        /// This method sets a long attribute within the XML contained in the 
        /// current instance.
        /// </summary>
        /// <param name="strName">The name of the attribute to set.</param>
        /// <param name="lValue">The value to set the attribute to.</param>
        public virtual void SetLongAttribute(string strName, long lValue)
        {
            m_oXmlElement.SetAttribute(strName, lValue.ToString());
        }

        /// <summary>
        /// This method returns the value of a double attribute as a double.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <param name="dDefault">The value to return if the attribute is empty or missing.</param>
        /// <returns>The double value desired or the default if the name is not found.</returns>
        public virtual double GetDoubleAttribute(string strName, double dDefault)
        {
            string strResult = m_oXmlElement.GetAttribute(strName);
            if (strResult.Length != 0)
            {
                return double.Parse(strResult);
            }
            else return dDefault;
        }

        /// <summary>
        /// This methods overloads GetDoubleAttribute and returns the string with
        /// the default to be 0.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <returns>The double value desired or 0 if the name is not found.</returns>
        public virtual double GetDoubleAttribute(string strName)
        {
            return GetDoubleAttribute(strName, 0);
        }

        /// <summary>
        /// This method sets a double attribute within the XML contained in the 
        /// current instance.
        /// </summary>
        /// <param name="strName">The name of the attribute to set.</param>
        /// <param name="dValue">The value to set the attribute to.</param>
        public virtual void SetDoubleAttribute(string strName, double dValue)
        {
            m_oXmlElement.SetAttribute(strName, dValue.ToString());
        }

        /// <summary>
        /// This method returns the value of a boolean attribute as a boolean.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <param name="bDefault">The value to return if strName is not an attribute name.</param>
        /// <returns>The bool value desired.</returns>
        public virtual bool GetBooleanAttribute(string strName, bool bDefault)
        {
            string strResult = m_oXmlElement.GetAttribute(strName);
            if (strResult.Length != 0)
            {
                // Backward compatibility
                // The value can be either 0 or 1 or  true or false.
                Int32 nConvertValue = 0;
                if (System.Int32.TryParse(strResult, out nConvertValue))
                {
                    return (nConvertValue != 0);
                }
                bool result = bDefault;
                if (System.Boolean.TryParse(strResult, out result))
                {
                    return result;
                }
                else
                {
                    return bDefault;
                }
            }
            else
                return bDefault;
        }

        /// <summary>
        /// This method overloads GetBooleanAttribute and returns the boolean with
        /// the default to be false.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <returns>The bool value desired or false if the name is not found.</returns>
        public virtual bool GetBooleanAttribute(string strName)
        {
            return GetBooleanAttribute(strName, false);
        }

        /// <summary>
        /// This method sets a boolean attribute within the XML contained in the 
        /// current instance.
        /// </summary>
        /// <param name="strName">The name of the attribute to set.</param>
        /// <param name="bValue">The value to set the attribute to.</param>
        public virtual void SetBooleanAttribute(string strName, bool bValue)
        {
            int intValue = (bValue ? 1 : 0);
            string strBoolString = intValue.ToString();
            m_oXmlElement.SetAttribute(strName, strBoolString);
        }

        /// <summary>
        /// This method returns the value of a int attribute as an integer.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <param name="nDefault">The value to return if strName is not an attribute name.</param>
        /// <returns>The int value desired or the default if the name is not found.</returns>
        public virtual Int32 GetIntAttribute(string strName, Int32 nDefault)
        {
            string strResult = m_oXmlElement.GetAttribute(strName);
            if (strResult.Length != 0)
            {
                return Int32.Parse(strResult);
            }
            else
                return nDefault;
        }

        /// <summary>
        /// This method overloads GetIntAttribute and returns the integer with
        /// the default to be 0.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <returns>The integer value desired or 0 if the name is not found.</returns>
        public virtual Int32 GetIntAttribute(string strName)
        {
            return GetIntAttribute(strName, 0);
        }

        /// <summary>
        /// This method sets a int attribute within the XML contained in the 
        /// current instance.
        /// </summary>
        /// <param name="strName">The name of the attribute to set.</param>
        /// <param name="nValue">The integer value to set the attribute to.</param>
        public virtual void SetIntAttribute(string strName, Int32 nValue)
        {
            string strIntString = nValue.ToString();
            m_oXmlElement.SetAttribute(strName, strIntString);
        }

        /// <summary>
        /// This method returns the value of a Date attribute as a DateTime.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <param name="dtmDefault">The value to return if strName is not an attribute name.</param>
        /// <returns>The DateTime value desired.</returns>
        public virtual DateTime GetDateAttribute(string strName, DateTime dtmDefault)
        {
            string strResult = m_oXmlElement.GetAttribute(strName);
            DateTime datetime;

            if (strResult.Length != 0)
            {
                try
                {
                    datetime = DateTime.Parse(strResult);
                }
                catch
                {
                    datetime = new DateTime(0);
                }
            }
            else
                return dtmDefault;

            return datetime;
        }

        /// <summary>
        /// This method overloads GetDateAttribute and returns the date with
        /// the default to be the date/time when method is called.
        /// </summary>
        /// <param name="strName">The name of the attribute to retrieve.</param>
        /// <returns>The DateTime value desired.</returns>
        public virtual DateTime GetDateAttribute(string strName)
        {
            return GetDateAttribute(strName, DateTime.Now);
        }

        /// <summary>
        /// This method sets a Date attribute within the XML contained in the 
        /// current instance.
        /// </summary>
        /// <param name="strName">The name of the attribute to set.</param>
        /// <param name="dtmValue">The Date value to set the attribute to.</param>
        public virtual void SetDateAttribute(string strName, System.DateTime dtmValue)
        {
            string strDateString = dtmValue.ToString(m_strDateFormatter);
            m_oXmlElement.SetAttribute(strName, strDateString);
        }

        /// <summary>
        /// This method retrieves a binary attribute value and returns it as a
        /// byte array.
        /// </summary>
        /// <param name="strName">Name of an attribute within the DataElement to retrieve.</param>
        /// <param name="byDefaultArray">
        /// If the attribute does not exist, return this value to the caller.</param>
        /// <returns>A byte array.</returns>
        public virtual byte[] GetBinaryAttribute(string strName, byte[] byDefaultArray)
        {
            string strAttrValue = m_oXmlElement.GetAttribute(strName);
            int nLength = strAttrValue.Length;
            if (nLength != 0)
            {
                // Must be an even number of chars to be correct
                if ((nLength % c_nCharsPerByte) != 0)
                {
                    return null;
                }
                else
                {
                    // Otherwise, convert to byte array and return
                    int nArgSize = nLength / c_nCharsPerByte;
                    byte[] byBinArray = new byte[nArgSize];
                    for (int nIndex = 0; nIndex < nArgSize; nIndex++)
                    {
                        // Store OR convert as appropriate
                        string strCurrStringValue = strAttrValue.Substring(nIndex * c_nCharsPerByte, ((nIndex + 1) * c_nCharsPerByte) - (nIndex * c_nCharsPerByte));
                        int nConvertedValue = int.MaxValue;
                        try
                        {
                            nConvertedValue = Convert.ToInt32(strCurrStringValue, c_nBinaryAttrRadix);
                        }
                        catch (FormatException)
                        {
                            return null;
                        }
                        // Check for valid byte value
                        if ((nConvertedValue < 0) || (nConvertedValue > c_nMaxByteValue))
                        {
                            return null;
                        }
                        byBinArray[nIndex] = (byte)nConvertedValue;
                    }
                    return byBinArray;
                }
            }
            else return byDefaultArray;
        }

        /// <summary>
        /// This method retrieves a binary attribute value and returns it as a
        /// byte array.  
        /// </summary>
        /// <remarks>
        /// Empty byte array will be the default if attribute does not exist.
        /// </remarks>
        /// <param name="strName">Name of an attribute within the DataElement to retrieve.</param>
        /// <returns>A byte array.</returns>
        public virtual byte[] GetBinaryAttribute(string strName)
        {
            return GetBinaryAttribute(strName, new byte[0]);
        }

        /// <summary>
        /// This method sets a binary attribute within the XML contained in the current
        /// instance
        /// </summary>
        /// <param name="strName">Name of the attribute to set.</param>
        /// <param name="byValueArray">Value to set the attribute to.</param>
        public virtual void SetBinaryAttribute(string strName, byte[] byValueArray)
        {
            // Go through each byte in the array and convert to string and append to a strbuilder
            StringBuilder oBuilder = new StringBuilder();
            int nSize = byValueArray.Length;
            for (int nIndex = 0; nIndex < nSize; nIndex++)
            {
                // Grab the byte and store as a hex string
                string strCurrentValue = Convert.ToString(byValueArray[nIndex], c_nBinaryAttrRadix);
                if (strCurrentValue.Length == 1)
                {
                    strCurrentValue = "0" + strCurrentValue;
                }
                oBuilder.Append(strCurrentValue);
            }
            // Store set of characters in the element
            m_oXmlElement.SetAttribute(strName, new String(oBuilder.ToString().ToCharArray()));
        }

        /// <summary>
        /// This method returns the name of the current element.
        /// </summary>
        /// <string>A string containing the element name.</string>
        public virtual string GetElementName()
        {
            return m_oXmlElement.Name;
        }

        /// <summary>
        /// Allows setting/getting the element text for this data element.
        /// </summary>
        public virtual string ElementText
        {
            get
            {
                return m_oXmlElement.InnerText;
            }
            set
            {
                m_oXmlElement.InnerText = value;
            }
        }

        /// <summary>
        /// This method returns whether or not there is an actual element within 
        /// this DataElement instance.
        /// </summary>
        /// <returns>True if this DataElement does not represent a legitimate
        /// XmlElement.</returns>
        public virtual bool IsNull()
        {
            return (m_oXmlElement == null);
        }

        /// <summary>
        /// This method returns an enumeration of DataElements that are the children 
        /// of the current DataElement.
        /// </summary>
        /// <returns>An IEnumerator of the child DataElements.</returns>
        public virtual IEnumerator GetChildElements()
        {
            XmlNodeList oNodes = m_oXmlElement.ChildNodes;
            ArrayList oArray = new ArrayList(oNodes.Count);

            for (int i = 0; i < oNodes.Count; i++)
            {
                XmlNode oNode = oNodes.Item(i);

                if (oNode.NodeType == XmlNodeType.Element)
                {
                    DataElement oData = new DataElement(m_oXmlDoc, (XmlElement)oNode, m_strDtdPath);
                    oArray.Add(oData);
                }
            }

            return oArray.GetEnumerator();
        }

        /// <summary>
        /// This method attempts to find a child element with an element name 
        /// matching the name given.  It is a shortcut method that searches the 
        /// entire heirarchy of this element.  For more complex selection, 
        /// perform an XSL query on this document using 'FindChildElementsByQuery()'.
        /// </summary>
        /// <param name="strName">The name of an XmlElement to retrieve.</param>
        /// <returns>A DataElement with the wrapped Xml Element (if found) or null 
        /// if this method could not find a child.</returns>
        public virtual DataElement FindChildElementByName(string strName)
        {
            try
            {
                return FindChildElementByName(strName, false);
            }
            catch (ChildNotFoundException) { }

            return null;
        }

        /// <summary>
        /// This method attempts to find a child element with an element name 
        /// matching the name given.  It is a shortcut method that searches the 
        /// entire heirarchy of this element.  For more complex selection, 
        /// perform an XSL query on this document using 'FindChildElementsByQuery()'.
        /// </summary>
        /// <param name="strName">The name of an XmlElement to retrieve.</param>
        /// <param name="bChildRequired">Indicates whether the child is required -- indicates
        /// a ChildNotFoundException should be thrown, if child is not found.</param>
        /// <returns>A DataElement with the wrapped Xml Element (if found) or null 
        /// if this method could not find a child.</returns>
        public virtual DataElement FindChildElementByName(string strName, bool bChildRequired)
        {
            XmlNodeList oNodeList = null;
            
            // Cannot pass an empty string to oXMLelement.SeleceNodes; apparently it will crash the app
            if (!String.IsNullOrEmpty(strName) && !"".Equals(strName.Trim()))
            {
                oNodeList = m_oXmlElement.SelectNodes("descendant::" + strName);
            }

            if ((oNodeList != null) && (oNodeList.Count > 0))
            {
                XmlNode oNode = oNodeList.Item(0);

                // Return it inside a DataElement
                return new DataElement(m_oXmlDoc, (XmlElement)oNode, m_strDtdPath);
            }
            else if (bChildRequired)
            {
                throw new ChildNotFoundException(this, strName);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// This method is the same as FindChildElementByName(), except that it 
        /// searches only the current arg and only one level below it instead of
        /// the whole heirarchy.
        /// </summary>
        /// <param name="strName">An expression to match against child elements.</param>
        /// <returns>The first matching element or a DataElement containing 
        /// a null element if no match is found.</returns>
        public virtual DataElement FindSingleChildElementByName(string strName)
        {
            // Note: Use a relative path as this test is designed to only search one level below this arg
            XmlElement oXmlElement = m_oXmlElement.SelectSingleNode(strName) as XmlElement;
            if (oXmlElement != null)
            {
                return new DataElement(m_oXmlDoc, oXmlElement, m_strDtdPath);
            }
            else
            {
                return new DataElement();
            }
        }

        /// <summary>
        /// This method returns the first DataElement that is a child of the 
        /// current instance and has an element name and attr that match the ones 
        /// passed in.
        /// </summary>
        /// <param name="strElementName">The element name to search for.</param>
        /// <param name="strAttributeName">The attribute name to search for.</param>
        /// <param name="strValue">The value the attribute must have.</param>
        /// <returns>The desired DataElement which would be null if 
        /// no matching element were found.</returns>
        public virtual DataElement FindChildElementByAttribute(string strElementName,
                                                               string strAttributeName,
                                                               string strValue)
        {
            try
            {
                return FindChildElementByAttribute(strElementName, strAttributeName, strValue, false);
            }
            catch (ChildNotFoundException) { }

            return null;
        }

        /// <summary>
        /// This method returns the first DataElement that is a child of the 
        /// current instance and has an element name and attr that match the ones 
        /// passed in.
        /// </summary>
        /// <param name="strElementName">The element name to search for.</param>
        /// <param name="strAttributeName">The attribute name to search for.</param>
        /// <param name="strValue">The value the attribute must have.</param>
        /// <param name="bChildRequired">Indicates whehter the child element is required.</param>
        /// <returns>The desired DataElement which would be null if no matching
        /// element were found.</returns>
        public virtual DataElement FindChildElementByAttribute(string strElementName, 
                                                               string strAttributeName,
                                                               string strValue,
                                                               bool bChildRequired)
        {
            string strSearch = "descendant::" + strElementName + "[@" + strAttributeName + "=" + XPathLiteral(strValue) + "]";
            XmlNode oNode = m_oXmlElement.SelectSingleNode(strSearch);
            if ((oNode != null) && (oNode.NodeType == XmlNodeType.Element))
            {
                return new DataElement(m_oXmlDoc, (XmlElement)oNode, m_strDtdPath);
            }
            else if (bChildRequired)
            {
                throw new ChildNotFoundException(this, strElementName);
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// This method returns the DataElements that are children of the current instance 
        /// and have an element name and attr that match the ones passed in.
        /// </summary>
        /// <param name="strElementName">The element name to search for.</param>
        /// <param name="strAttributeName">The attribute name to search for.</param>
        /// <param name="strValue">The value the attribute must have.</param>
        /// <returns>Enumeration of DataElement</returns>
        public virtual IEnumerator FindChildElementsByAttribute(string strElementName, 
                                                                string strAttributeName, 
                                                                string strValue)
        {
            ArrayList oList = new ArrayList();
            string strSearch = "descendant::" + strElementName + "[@" + strAttributeName +
                "=" + XPathLiteral(strValue) + "]";
            try
            {
                IEnumerator oEnumerator = m_oXmlElement.SelectNodes(strSearch).GetEnumerator();

                while ((oEnumerator != null) && oEnumerator.MoveNext())
                {
                    oList.Add(new DataElement(m_oXmlDoc, (XmlElement)oEnumerator.Current, m_strDtdPath));
                }
            }
            catch (Exception) { }
            return oList.GetEnumerator();
        }

        /// <summary>
        /// This method returns the given value as an XPath string literal: quoted with
        /// apostrophes, with quotation marks if it holds an apostrophe, and joined with
        /// concat() if it holds both.
        /// </summary>
        /// <param name="strValue">The value to quote.</param>
        /// <returns>The XPath literal.</returns>
        private static string XPathLiteral(string strValue)
        {
            if ((strValue == null) || (strValue.IndexOf('\'') < 0))
            {
                return "'" + strValue + "'";
            }
            else if (strValue.IndexOf('"') < 0)
            {
                return "\"" + strValue + "\"";
            }
            else
            {
                return "concat('" + strValue.Replace("'", "', \"'\", '") + "')";
            }
        }

        /// <summary>
        /// This method returns all DataElements that are children of the current instance 
        /// and have an element name that matches the one passed in.
        /// </summary>
        /// <param name="strName">The element name to search for.</param>
        /// <returns>Enumeration of DataElement.</returns>
        public virtual IEnumerator FindChildElementsByName(string strName)
        {
            try
            {
                return FindChildElementsByName(strName, false);
            }
            catch (ChildNotFoundException) { }

            return null;
        }

        /// <summary>
        /// This method returns all DataElements that are children of the current instance 
        /// and have an element name that matches the one passed in.
        /// </summary>
        /// <param name="strName">The element name to search for.</param>
        /// <param name="bChildRequired">Indicates whether the child element is required.</param>
        /// <returns>Enumeration of DataElement.</returns>
        public virtual IEnumerator FindChildElementsByName(string strName, bool bChildRequired)
        {
            ArrayList oList = new ArrayList();
            XmlNodeList oElementList = m_oXmlElement.SelectNodes("descendant::" + strName);

            if ((oElementList != null) && (oElementList.Count > 0))
            {
                IEnumerator oEnumerator = oElementList.GetEnumerator();
                while ((oEnumerator != null) && oEnumerator.MoveNext())
                {
                    oList.Add(new DataElement(m_oXmlDoc, (XmlElement)oEnumerator.Current, m_strDtdPath));
                }
            }
            else if (bChildRequired)
            {
                throw new ChildNotFoundException(this, strName);
            }

            return oList.GetEnumerator();
        }

        /// <summary>
        /// This method returns all DataElements that match the given
        /// path relative to the current instance.
        /// </summary>
        /// <param name="strName">The element name to search for.</param>
        /// <returns>List of all DataElements with the given name</returns>
        public virtual List<DataElement> FindAllChildElementsByName(string strName)
        {
            List<DataElement> elementList = new List<DataElement>();
            XmlNodeList oElementList = m_oXmlElement.SelectNodes(strName);

            if ((oElementList != null) && (oElementList.Count > 0))
            {
                IEnumerator oEnumerator = oElementList.GetEnumerator();
                while ((oEnumerator != null) && oEnumerator.MoveNext())
                {
                    elementList.Add(new DataElement(m_oXmlDoc, (XmlElement)oEnumerator.Current, m_strDtdPath));
                }
            }

            return elementList;
        }

        /// <summary>
        /// This method returns the DataElements that match the results
        /// of the XSL Query string passed in.
        /// </summary>
        /// <returns>An IEnumerator containing matching elements.</returns>
        public IEnumerator FindChildElementsByQuery(string strXSLQuery)
        {
            ArrayList oList = new ArrayList();

            XmlNodeList oNodeList = m_oXmlElement.SelectNodes(strXSLQuery);
            if ((oNodeList != null) && (oNodeList.Count > 0))
            {
                IEnumerator oEnumerator = oNodeList.GetEnumerator();
                while (oEnumerator.MoveNext())
                {
                    oList.Add(new DataElement(m_oXmlDoc, (XmlElement)oEnumerator.Current, m_strDtdPath));
                }
            }
            return oList.GetEnumerator();
        }
        
        /// <summary>
        /// This method returns a copy of the wrapped XML element as a new 
        /// DataElement.
        /// </summary>
        /// <returns>A DataElement instance containing a copy of the wrapped XML Element.</returns>
        public virtual DataElement CopyElement()
        {
            DataElement copyElement = new DataElement();
            // A child element's string has no doctype, so only a copy of the document element is validated.
            copyElement.SetXmlString(GetXmlString(), (m_oXmlElement == m_oXmlDoc.DocumentElement) ? m_strDtdPath : "");
            return copyElement;
        }

        /// <summary>
        /// This method indicates that this class Implements ICloneable.
        /// </summary>
        /// <returns>The clone of this object.</returns>
        public virtual Object Clone()
        {
            return this.CopyElement();
        }

        /// <summary>
        /// This method creates a child element.  Because it is created with
        /// the same document as the current instance, the new element is "owned" by
        /// this instance's document.
        /// </summary>
        /// <param name="strName">The name, (e.g. ElementName)
        /// of the element you want to create.</param>
        /// <returns>A DataElement which contains the requested element.</returns>
        public virtual DataElement CreateChildElement(string strName)
        {
            XmlElement oChild = m_oXmlDoc.CreateElement(strName);

            m_oXmlElement.AppendChild(oChild);

            return new DataElement(m_oXmlDoc, oChild, m_strDtdPath);
        }

        /// <summary>
        /// This method inserts a given DataElement that is not already in
        /// the Dom AFTER the current instance's element.  I.e. the new
        /// element is inserted after the current instance element as a sibling
        /// of that element.
        /// </summary>
        /// <param name="oSibling">A brand spankin' new DataElement
        /// (as yet not Imported).</param>
        public virtual void InsertElementAfter(DataElement oSibling)
        {
            XmlNode oCurrentParentNode = m_oXmlElement.ParentNode;

            // Get DataElement represented as an Xml Element
            XmlElement oElem = oSibling.m_oXmlElement;

            // Insert it into this DOM tree after the current Element.
            oCurrentParentNode.InsertAfter(oElem, m_oXmlElement);
            return;
        }

        /// <summary>
        /// This method deletes the child element specified.
        /// </summary>
        /// <param name="oDeletedChild">A DataElement representing the child to delete.</param>
        public virtual void DeleteChild(DataElement oDeletedChild)
        {
            m_oXmlElement.RemoveChild(oDeletedChild.m_oXmlElement);
        }

        /// <summary>
        /// This method will move the element under the specified parent to the back
        /// of the child list - does not remove and recreate it.
        /// </summary>
        /// <param name="oParent">Parent element in PropFile</param>
        public virtual void MoveToBack(DataElement oParent)
        {
            oParent.m_oXmlElement.InsertBefore(m_oXmlElement, null);
        }

        /// <summary>
        /// This method frees up the containing document.  Call when finished using this
        /// instance.
        /// </summary>
        protected internal virtual void DomCleanup()
        {
            m_oXmlDoc = null;
            m_oXmlElement = null;
        }

    }
}
