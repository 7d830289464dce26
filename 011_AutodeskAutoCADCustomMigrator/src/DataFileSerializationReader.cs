/*
 * Turns a data-file XML document into a DataFile object: it reads product settings, registry nodes
 * with their typed values and file lists, environment variables, loose file paths and material
 * libraries. The class walks the document by hand on top of XmlSerializationReader instead of
 * relying on serializer attributes. Read_DataFile is the entry point, and it calls one Read method
 * per nested element, each of which fills a DataFile, MachineRegEntry or RegValuePair passed down
 * to it. InitIDs must run on the same Reader before any Read method, because every element-name
 * test compares strings from the reader's name table by reference.
 */
#pragma warning disable 1591

namespace Autodesk.AutoCAD.CustomMigrator {
    using System;
    using System.Xml.Serialization;

    
    /// <summary>
    /// Each element reader follows the same shape: an optional null check, an xsi:type check, a
    /// skip for empty elements, then a loop over children that ends at the parent's end tag, which
    /// ReadEndElement consumes.
    /// </summary>
    internal class DataFileSerializationReader : System.Xml.Serialization.XmlSerializationReader {
        
        /// <summary>
        /// Element names held as atomized strings from the reader's NameTable, set by InitIDs. They
        /// are compared by reference, so each one must come from the same table the Reader uses.
        /// </summary>
        private string id1_DataFileRoot;
        private string id2_RegistryNode;
        private string id8_ProductInfo;
        private string id9_RegistryRootKey;
        private string id10_ProductName;
        private string id11_ProductID;
        private string id12_ProductTag;
        private string id13_Language;
        private string id14_CurrentCulture;
        private string id15_RoamableRootFolder;
        private string id16_LocalRootFolder;
        private string id17_InstallDir;
        private string id18_AllUsersRootFolder;
        private string id19_NodeName;
        private string id20_Values;
        private string id21_DWordValue;
        private string id22_StringValue;
        private string id23_ByteValue;
        private string id24_Name;
        private string id25_Value;
        private string id26_Files;
        private string id27_FileName;
        private string id28_Version;
        private string id29_EnvironmentVariables;
        private string id30_EnvironmentVariable;
        private string id31_Key;
        private string id_LooseFiles;
        private string id_LooseFile;
        private string id_MaterialLibraries;

        private void NullStatement()
        {}

        /// <summary>
        /// Required override of the abstract base; this reader registers no callbacks.
        /// </summary>
        protected override void InitCallbacks() {
        }
        
        /// <summary>
        /// Reads from the first content node. A root element with any other name throws; a
        /// non-element node goes to UnknownNode and nothing is read.
        /// </summary>
        public void Read_DataFile(DataFile o) {
            Reader.MoveToContent();
            if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                // The reference comparison only works because LocalName returns the atomized
                // instance that InitIDs stored from the same name table.
                if ((object)(Reader.LocalName) == (object)id1_DataFileRoot) {
                     Read1_DataFile(o, false, true); 
                } else {
                    throw CreateUnknownNodeException();
                }
            }
            else UnknownNode(null);
        }
        
        private void Read1_DataFile(DataFile o, bool isNullable, bool checkType) {
            // Every caller in this file passes isNullable as false, so an xsi:nil element is never
            // treated as null here.
            if (isNullable && ReadNull()) return;
            if (checkType) {
                System.Xml.XmlQualifiedName xsiType = GetXsiType(); 
                // An absent xsi:type is accepted, a matching type name is accepted, and any other
                // type makes the method throw.
                if (xsiType == null || (object) ((System.Xml.XmlQualifiedName) xsiType).Name == (object)id1_DataFileRoot) {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException((System.Xml.XmlQualifiedName) xsiType);
                }
            }

            // Moves back to the element itself from any attribute, so IsEmptyElement describes the
            // element.
            Reader.MoveToElement();

            // A self-closing root leaves the DataFile untouched and moves the reader past it.
            if (Reader.IsEmptyElement) {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            // Unlike the nested readers, this loop also stops at EOF. Children may come in any
            // order and may repeat, and each recognized one is handed to its own reader.
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement && !Reader.EOF) {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element) {
                    if ((object) Reader.LocalName == (object) id8_ProductInfo) {
                        Read2_ProductInfo(o, false, true);
                    } else if ((object) Reader.LocalName == (object) id_LooseFiles) {
                        Read_LooseFiles(o, false, true);
                    }
                    else if ((object) Reader.LocalName == (object) id2_RegistryNode) {
                        Read3_RegistryNode(o, false, true);
                    } else if ((object) Reader.LocalName == (object) id_MaterialLibraries) {
                        Read_MaterialLibraris(o, false, true);
                    } else {
                        // Unrecognized elements and non-element nodes are passed to the base
                        // UnknownNode handling, which moves past them, so reading carries on.
                        UnknownNode((object) o);
                    }
                } else {
                    UnknownNode((object) o);
                }
                // Skips whitespace and comments so the loop test sees the next element or the
                // closing tag.
                Reader.MoveToContent();
            }
            ReadEndElement();
        }

        private void Read2_ProductInfo(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return ;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType(); 
                if (xsiType == null || (object) ((System.Xml.XmlQualifiedName) xsiType).Name == (object)id8_ProductInfo) {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException((System.Xml.XmlQualifiedName) xsiType);
                }
            }
        
            // One flag per scalar child, so each one is taken only once. Index 7 is Version and
            // index 6 belongs to EnvironmentVariables, which is never set. A second ProductName,
            // for example, falls through to UnknownNode and the first value stays.
            bool[] paramsRead = new bool[8];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id9_RegistryRootKey) {
                        // ReadElementString returns the element's text and leaves the reader after
                        // its end tag, so the loop continues with the next sibling.
                        df.RegRootKey = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && (object) Reader.LocalName == (object) id10_ProductName) {
                        df.ProductName = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if (!paramsRead[7] && (object) Reader.LocalName == (object) id28_Version) {
                        df.Version = Reader.ReadElementString();
                        paramsRead[7] = true;
                    }
                    else if (!paramsRead[2] && (object) Reader.LocalName == (object) id11_ProductID) {
                        df.ProductID = Reader.ReadElementString();
                        paramsRead[2] = true;
                    }
                    else if (!paramsRead[3] && (object) Reader.LocalName == (object) id12_ProductTag) {
                        df.ProductTag = Reader.ReadElementString();
                        paramsRead[3] = true;
                    }
                    else if (!paramsRead[4] && (object) Reader.LocalName == (object) id13_Language) {
                        df.Language = Reader.ReadElementString();
                        paramsRead[4] = true;
                    }
                    else if (!paramsRead[5] && (object) Reader.LocalName == (object) id14_CurrentCulture) {
                        df.Culture = Reader.ReadElementString();
                        paramsRead[5] = true;
                    }
                    else if (!paramsRead[6] && (object) Reader.LocalName == (object)id29_EnvironmentVariables) {
                        // Environment variables are merged straight into df.EnvVars rather than
                        // into a ProductInfo object.
                        Read9_EnvVars(df, false, true);                        
                    }
                    else {
                        UnknownNode((object) df);
                    }
                }
                else {
                    UnknownNode((object) df);
                }
                Reader.MoveToContent();
            }
            ReadEndElement();            
        }

        private void Read3_RegistryNode(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType(); 
                if (xsiType == null || (object) ((System.Xml.XmlQualifiedName) xsiType).Name == (object)id8_ProductInfo) {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException((System.Xml.XmlQualifiedName) xsiType);
                }
            }
            // The entry is added to df.RegNodes before its children are read. An empty
            // RegistryNode element therefore still leaves an entry with default fields.
            MachineRegEntry mre = new MachineRegEntry();
            df.RegNodes.Add(mre);

            bool[] paramsRead = new bool[2];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // NodeName is taken once. Values elements are not limited, and each one adds
                    // its pairs to the same entry.
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id19_NodeName) {
                        mre.NodeName = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if ((object) Reader.LocalName == (object) id20_Values) {
                        Read4_Values(mre, false, true);
                    }
                    else {
                        UnknownNode((object) df);
                    }
                }
                else {
                    UnknownNode((object) df);
                }
                Reader.MoveToContent();
            }
            ReadEndElement();            
        }

        private void Read9_EnvVars(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object) xsiType.Name == id29_EnvironmentVariables)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
        
            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Each EnvironmentVariable child is read by Read10_EnvVar, which adds one
                    // key/value pair to df.EnvVars.
                    if ((object) Reader.LocalName == (object) id30_EnvironmentVariable) {
                        Read10_EnvVar(df, false, true);
                    }
                    else {
                        UnknownNode((object) df);
                    }
                }
                else {
                    UnknownNode((object) df);
                }
                Reader.MoveToContent();
            }
            ReadEndElement();            
        }

        private void Read10_EnvVar(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object) xsiType.Name == id30_EnvironmentVariable)
                {
                }
                else if (xsiType != null               ) {
                    throw CreateUnknownTypeException(xsiType);
                }            
            }
            bool[] paramsRead = new bool[2];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();

            // Key and value start as empty strings, so a variable missing either child is still
            // added, with an empty string in that place.
            string key = string.Empty, val = string.Empty;
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id31_Key) {
                        key = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && (object) Reader.LocalName == (object) id25_Value) {
                        val = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else {
                        UnknownNode((object) df);
                    }
                }
                else {
                    UnknownNode((object) df);
                }
                Reader.MoveToContent();
            }
            // The pair is added only after the closing tag is consumed, once both children have
            // been seen. A self-closing EnvironmentVariable returned earlier and adds nothing.
            ReadEndElement();      
            df.EnvVars.Add(key, val);      
        }

        private void Read_LooseFiles(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object) xsiType.Name == id_LooseFiles)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }                
            }
            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Each LooseFile child adds one path to df.LooseFiles, in document order.
                    if ((object) Reader.LocalName == (object) id_LooseFile)
                    {
                        Read_LooseFile(df, false, true);
                    }
                    else {
                        UnknownNode((object) df);
                    }
                }
                else {
                    UnknownNode((object) df);
                }
                Reader.MoveToContent();
            }
            ReadEndElement();
        }
        private void Read_LooseFile(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object) xsiType.Name == id_LooseFile)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }                
            }
            Reader.MoveToElement();

            // A self-closing LooseFile is skipped and adds no entry, so no empty path ever enters
            // the list.
            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            // The element's whole text is taken as one path.
            df.LooseFiles.Add(Reader.ReadElementString());
        }
        private void Read_MaterialLibraris(DataFile df, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object)xsiType.Name == id_LooseFiles)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }                
            }
            // This needs to deserialize custom format. So we pass the reader to a serializer for the target type. 
            XmlSerializer ser = new XmlSerializer(typeof(MatLibFilePackage));
            // The reader is handed to a separate XmlSerializer for MatLibFilePackage. The outer
            // loop's MoveToContent then continues from wherever that serializer leaves the reader.
            // Because of the `as` cast, a result of another type stores null.
            df.MaterialLibraryFiles = ser.Deserialize(Reader) as MatLibFilePackage;            
        }

        private void Read4_Values(MachineRegEntry mre, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object)xsiType.Name == id20_Values)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            // Only flag 0 is ever tested, and it is never set, so none of the value kinds is
            // limited to one occurrence.
            bool[] paramsRead = new bool[2];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();

            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                // A new pair is created and appended to mre.Values on every pass, including passes
                // that end in UnknownNode. A comment node between values therefore also adds a
                // pair with default fields.
                RegValuePair rvp = new RegValuePair();
    
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id21_DWordValue) {
                        Read5_DWordValue(rvp, false, true);                        
                    }
                    else if ((object) Reader.LocalName == (object) id22_StringValue) {
                        Read6_StringValue(rvp, false, true);
                    }
                    else if ((object) Reader.LocalName == (object) id23_ByteValue) {
                        Read7_ByteValue(rvp, false, true);
                    }
                    else {
                        UnknownNode((object) rvp);
                    }
                }
                else {
                    UnknownNode((object) rvp);
                }
                mre.Values.Add(rvp);
                Reader.MoveToContent();
            }

            ReadEndElement();            
        }

        private void Read5_DWordValue(RegValuePair rvp, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object)xsiType.Name == id21_DWordValue)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }                
            }

            bool[] paramsRead = new bool[2];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id24_Name) {
                        rvp.Name = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && (object) Reader.LocalName == (object) id25_Value) {
                        // ReadElementContentAsInt parses the text as an integer and throws on text
                        // that is not a valid integer.
                        rvp.Value = Reader.ReadElementContentAsInt();
                        paramsRead[1] = true;
                    }
                    else if ((object) Reader.LocalName == (object) id26_Files) {
                        Read8_Files(rvp, false, true);
                    }
                    else {
                        UnknownNode((object) rvp);
                    }
                }
                else {
                    UnknownNode((object) rvp);
                }
                Reader.MoveToContent();
            }

            ReadEndElement();          
        }

        private void Read6_StringValue(RegValuePair rvp, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return ;

            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType(); 
                if (xsiType == null || (object) xsiType.Name == id22_StringValue) {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            bool[] paramsRead = new bool[2];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id24_Name) {
                        rvp.Name = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && (object) Reader.LocalName == (object) id25_Value) {
                        // For a string value, Value holds the element's text as it appears, with
                        // no expansion applied.
                        rvp.Value = Reader.ReadElementString();
                        paramsRead[1] = true;
                    }
                    else if ((object) Reader.LocalName == (object) id26_Files) {
                        Read8_Files(rvp, false, true);
                    }
                    else {
                        UnknownNode((object) rvp);
                    }
                }
                else {
                    UnknownNode((object) rvp);
                }
                Reader.MoveToContent();
            }

            ReadEndElement();            
        }

        private void Read7_ByteValue(RegValuePair rvp, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object) xsiType.Name == id22_StringValue)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }

            bool[] paramsRead = new bool[2];

            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return;
            }

            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    if (!paramsRead[0] && (object) Reader.LocalName == (object) id24_Name) {
                        rvp.Name = Reader.ReadElementString();
                        paramsRead[0] = true;
                    }
                    else if (!paramsRead[1] && (object) Reader.LocalName == (object) id25_Value) {
                        // The buffer holds one byte more than 4096, so the first read shows
                        // whether the decoded value is longer than 4096 bytes.
                        byte[] b = new byte[4096 + 1];
                        // Returns how many decoded bytes were written. The stored copy is cut to
                        // exactly that many, so a 20-byte value is stored as a 20-byte array.
                        int l = Reader.ReadElementContentAsBase64(b, 0, b.Length);
                        byte[] b1 = new byte[l];
                        Array.Copy(b, b1, l);
                        rvp.Value = b1;
                        paramsRead[1] = true;
                        // When the first read filled all 4097 bytes, the stored array keeps those
                        // 4097 bytes and further chunks are read into the buffer and dropped until
                        // a read returns 4096 or fewer. For a 5000-byte value, 4097 bytes are
                        // stored and the next read returns 903, which ends the loop.
                        if (l > 4096) {
                            while (l > 4096)
                                l = Reader.ReadElementContentAsBase64(b, 0, 4096 + 1);
                        }
                    }
                    else if ((object) Reader.LocalName == (object) id26_Files) {
                        Read8_Files(rvp, false, true);
                    }
                    else {
                        UnknownNode((object) rvp);
                    }
                }
                else {
                    UnknownNode((object) rvp);
                }
                Reader.MoveToContent();
            }

            ReadEndElement();            
        }

        private void Read8_Files(RegValuePair rvp, bool isNullable, bool checkType)
        {
            if (isNullable && ReadNull())
                return;
            if (checkType)
            {
                System.Xml.XmlQualifiedName xsiType = GetXsiType();
                if (xsiType == null || (object) xsiType.Name == id26_Files)
                {
                }
                else if (xsiType != null) {
                    throw CreateUnknownTypeException(xsiType);
                }
            }
            Reader.MoveToElement();

            if (Reader.IsEmptyElement)
            {
                Reader.Skip();
                return ;
            }
            Reader.ReadStartElement();
            Reader.MoveToContent();
            
            while (Reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                if (Reader.NodeType == System.Xml.XmlNodeType.Element)
                {
                    // Every FileName child adds its text to rvp.Files, in document order.
                    // Duplicates are kept.
                    if ((object) Reader.LocalName == (object) id27_FileName) {
                        rvp.Files.Add(Reader.ReadElementString());
                    }
                    else {
                        UnknownNode((object) rvp);
                    }
                }
                else {
                    UnknownNode((object) rvp);
                }
                Reader.MoveToContent();
            }

            ReadEndElement();            
        }
        /// <summary>
        /// Adds each element name to the reader's NameTable and keeps the returned instance. This
        /// is what makes the reference comparisons in the Read methods match. It has to run against
        /// the same Reader before reading starts.
        /// </summary>
        protected override void InitIDs()
        {
            id1_DataFileRoot = Reader.NameTable.Add("DataFileRoot");
            id2_RegistryNode = Reader.NameTable.Add("RegistryNode");
            id8_ProductInfo = Reader.NameTable.Add("ProductInfo");
            id9_RegistryRootKey = Reader.NameTable.Add("RegistryRootKey");
            id10_ProductName = Reader.NameTable.Add("ProductName");
            id11_ProductID = Reader.NameTable.Add("ProductID");
            id12_ProductTag = Reader.NameTable.Add("ProductTag");
            id13_Language = Reader.NameTable.Add("Language");
            id14_CurrentCulture = Reader.NameTable.Add("CurrentCulture");
            id15_RoamableRootFolder = Reader.NameTable.Add("RoamableRootFolder");
            id16_LocalRootFolder = Reader.NameTable.Add("LocalRootFolder");
            id17_InstallDir = Reader.NameTable.Add("InstallDir");
            id18_AllUsersRootFolder = Reader.NameTable.Add("AllUsersRootFolder");
            id19_NodeName = Reader.NameTable.Add("NodeName");
            id20_Values = Reader.NameTable.Add("Values");
            id21_DWordValue = Reader.NameTable.Add("DWordValue");
            id22_StringValue = Reader.NameTable.Add("StringValue");
            id23_ByteValue = Reader.NameTable.Add("ByteValue");
            id24_Name = Reader.NameTable.Add("Name");
            id25_Value = Reader.NameTable.Add("Value");
            id26_Files = Reader.NameTable.Add("Files");
            id27_FileName = Reader.NameTable.Add("FileName");
            id28_Version = Reader.NameTable.Add("Version");
            id29_EnvironmentVariables = Reader.NameTable.Add("EnvironmentVariables");
            id30_EnvironmentVariable = Reader.NameTable.Add("EnvironmentVariable");
            id31_Key = Reader.NameTable.Add("Key");
            id_LooseFiles = Reader.NameTable.Add("LooseFiles");
            id_LooseFile = Reader.NameTable.Add("LooseFile");
            id_MaterialLibraries = Reader.NameTable.Add("MaterialLibraries");
        }
        
    }
}
