/*
 * Creates, tags, links and exports connection-point blocks in an AutoCAD drawing.
 * ConnectionPointManager builds the block definition, registers an xdata application under the
 * same name as the block, and inserts references. ConnectionPointReferenceUtil reads and writes
 * one reference's xdata as alternating name/value strings. Two references count as connected when
 * their GUID entries match: Connect copies one GUID onto the other, and Disconnect gives a
 * reference a fresh one. Each manager method comes as a pair: one opens and commits its own
 * transaction, and the other works inside a transaction the caller already holds.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.Interop.ConnectionPoint
{
    public class ConnectionPointManager
    {
        /// <summary>
        /// The block definition name. It is also the registered application name under which every
        /// reference's xdata is stored and looked up.
        /// </summary>
        static String strBlockName = "JALRANIX_CONNECTION_POINT";
        static String strFileName = "JalranixConnectionPoint";

        /// <summary>
        /// Gets JALRANIX_CONNECTION_POINT block name
        /// </summary>
        public static string BlockName
        {
            get { return ConnectionPointManager.strBlockName; }
        }

        /// <summary>
        /// Gets JALRANIX_CONNECTION_POINT DWG file name 
        /// </summary>
        public static string FileName
        {
            get { return ConnectionPointManager.strFileName; } 
        }

        #region Public static methods

        /// <summary>
        /// Is JALRANIX_CONNECTION_POINT block is defined
        /// </summary>
        /// <param name="dwg"></param>
        /// <returns></returns>
        public static bool IsBlockTableRecordDefined(Database dwg)
        {
            // Opens and commits a short read-only transaction of its own, so it can be called
            // without any transaction active.
            return (ConnectionPointManager.GetBlockTableRecordId(dwg) != ObjectId.Null);
        }

        /// <summary>
        /// Gets JALRANIX_CONNECTION_POINT block ObjectId 
        /// </summary>
        /// <param name="dwg"></param>
        /// <returns></returns>
        public static ObjectId GetBlockTableRecordId(Database dwg)
        {
            // Stays ObjectId.Null when the block table has no entry with the block name.
            ObjectId btrId = ObjectId.Null;
            using (Transaction tr = dwg.TransactionManager.StartTransaction())
            {
                btrId = GetBlockTableRecordId(tr, dwg);
                tr.Commit();
            }
            return btrId;
        }

        /// <summary>
        /// Gets JALRANIX_CONNECTION_POINT block ObjectId (for transaction use)
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="dwg"></param>
        /// <returns></returns>
        public static ObjectId GetBlockTableRecordId(Transaction tr, Database dwg)
        {
            ObjectId btrId = ObjectId.Null;
            // Has is checked before the indexer, so a missing definition returns ObjectId.Null
            // instead of throwing.
            BlockTable bt = (BlockTable)tr.GetObject(dwg.BlockTableId, OpenMode.ForRead);
            if (bt.Has(ConnectionPointManager.BlockName))
            {
                btrId = bt[ConnectionPointManager.BlockName];
            }
            return btrId;
        }

        /// <summary>
        /// Creates JALRANIX_CONNECTION_POINT block definition
        /// </summary>
        /// <param name="dwg"></param>
        /// <returns></returns>
        public static ObjectId CreateBlockTableRecord(Database dwg)
        {
            // Nothing here checks whether the definition already exists, so callers normally test
            // IsBlockTableRecordDefined first.
            ObjectId btrId = ObjectId.Null;
            using (Transaction tr = dwg.TransactionManager.StartTransaction())
            {
                btrId = CreateBlockTableRecord(tr, dwg);
                tr.Commit();
            }
            return btrId;
        }

        /// <summary>
        /// Creates JALRANIX_CONNECTION_POINT block definition (for transaction use)
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="dwg"></param>
        /// <returns></returns>
        public static ObjectId CreateBlockTableRecord(Transaction tr, Database dwg)
        {
            // Add RegApp entry for block name to drawing
            AddRegAppTableRecord(tr, dwg);

            // Create new block table record and add to block table
            BlockTable bt = (BlockTable)tr.GetObject(dwg.BlockTableId, OpenMode.ForWrite);
            // The record is added to the block table and the transaction before any solids are
            // appended, so AppendEntity works on an object the database already owns.
            BlockTableRecord btr = new BlockTableRecord();
            btr.Name = ConnectionPointManager.BlockName;
            ObjectId btrId = bt.Add(btr);
            tr.AddNewlyCreatedDBObject(btr, true);

            // Set scale factor to correspond to drawing unit
            int nScale = (dwg.Insunits == UnitsValue.Millimeters ? 25 : 1);

            // Push head(on top);
            Solid3d cylinder = new Solid3d();
            // CreateBox builds the cube around the origin, so moving it up by nScale makes it span
            // z 0 to 2·nScale. With millimetres (nScale 25) that is a 50 cube spanning z 0 to 50.
            cylinder.CreateBox(2 * nScale, 2 * nScale, 2 * nScale);
            cylinder.TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, nScale)));

            Solid3d sphere = new Solid3d();
            sphere.CreateSphere(nScale);
            sphere.Color = Autodesk.AutoCAD.Colors.Color.FromColor (System.Drawing.Color.DarkRed);
            // Intersecting the sphere (radius nScale, centred on the origin) with the raised cube
            // keeps only the half at or above z 0. With nScale 25 that is a dome of radius 25 and
            // height 25. The cube is used only as a cutting tool and is never appended.
            sphere.BooleanOperation(BooleanOperationType.BoolIntersect, cylinder);

            btr.AppendEntity(sphere);
            tr.AddNewlyCreatedDBObject(sphere, true);

            // Push stem(middle);
            Solid3d cone1 = new Solid3d();
            // The arguments are height 2·nScale, base radii 0.2·nScale and top radius 0.2·nScale.
            // Equal base and top radii make this a straight rod rather than a taper.
            cone1.CreateFrustum(2 * nScale, 0.2 * nScale, 0.2 * nScale, 0.2 * nScale);
            cone1.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.DarkBlue);
            // The frustum is built around the origin, so raising it by 1.5·nScale places the rod
            // from z 0.5·nScale to 2.5·nScale. With nScale 25 that is z 12.5 to 62.5, so it starts
            // inside the dome.
            cone1.TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, 1.5 * nScale)));
            btr.AppendEntity(cone1);
            tr.AddNewlyCreatedDBObject(cone1, true);

            Solid3d cone2 = new Solid3d();
            // Top radius 0 makes this a true cone: height 0.6·nScale, base radius 0.4·nScale.
            cone2.CreateFrustum(0.6 * nScale, 0.4 * nScale , 0.4 * nScale , 0);
            cone2.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.DarkBlue);
            // Raised by 2.5·nScale, the cone spans z 2.2·nScale to 2.8·nScale. It overlaps the top
            // of the rod and forms the tip of the symbol.
            cone2.TransformBy(Matrix3d.Displacement(new Vector3d(0, 0, 2.5 * nScale)));
            btr.AppendEntity(cone2);
            tr.AddNewlyCreatedDBObject(cone2, true);

            // Nothing here commits. The caller's transaction must be committed for the definition
            // and its regapp record to persist.
            return btrId;
        }


        /// <summary>
        /// Connects 2 JALRANIX_CONNECTION_POINT blocks
        /// </summary>
        /// <param name="br1"></param>
        /// <param name="br2"></param>
        public static void Connect(BlockReference br1, BlockReference br2)
        {
            // IsValid checks both the block definition name and that the GUID and handle entries
            // exist. Anything else is rejected with WrongObjectType.
            ConnectionPointReferenceUtil cp1 = new ConnectionPointReferenceUtil(br1);
            ConnectionPointReferenceUtil cp2 = new ConnectionPointReferenceUtil(br2);

            if (cp1.IsValid && cp2.IsValid)
            {
                // They both shall have same GUID
                cp1.Guid = cp2.Guid;
            }
            else
            {
                // Not valid JALRANIX_CONNECTION_POINTS
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    ErrorStatus.WrongObjectType);

            }
        }

        /// <summary>
        /// Connects 2 JALRANIX_CONNECTION_POINT blocks
        /// </summary>
        /// <param name="brId1"></param>
        /// <param name="brId2"></param>
        public static void Connect(ObjectId brId1, ObjectId brId2)
        {
            // The transaction comes from brId1's database, so both ids are expected to live in
            // that same drawing.
            using (Transaction tr = brId1.Database.TransactionManager.StartTransaction())
            {
                Connect(tr, brId1, brId2);
                tr.Commit();
            }
        }

        /// <summary>
        /// Connects 2 JALRANIX_CONNECTION_POINT blocks
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="brId1"></param>
        /// <param name="brId2"></param>
        public static void Connect(Transaction tr, ObjectId brId1, ObjectId brId2)
        {
            // The first reference is opened for write because Connect overwrites its GUID entry.
            // The second is only read.
            BlockReference br1 = (BlockReference)tr.GetObject(brId1, OpenMode.ForWrite);
            BlockReference br2 = (BlockReference)tr.GetObject(brId2, OpenMode.ForRead);
            Connect(br1, br2);
        }
        
        /// <summary>
        /// Disconnect JALRANIX_CONNECTION_POINT block from others
        /// </summary>
        /// <param name="brId"></param>
        public static void Disconnect(ObjectId brId)
        {
            using (Transaction tr = brId.Database.TransactionManager.StartTransaction())
            {
                Disconnect(tr, brId);
                tr.Commit();
            }
        }

        /// <summary>
        /// Disconnect JALRANIX_CONNECTION_POINT block from others
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="brId"></param>
        public static void Disconnect(Transaction tr, ObjectId brId)
        {
            // The reference is opened for write because Disconnect overwrites its xdata.
            BlockReference br = (BlockReference)tr.GetObject(brId, OpenMode.ForWrite);
            Disconnect(br);
        }

        /// <summary>
        /// Disconnect JALRANIX_CONNECTION_POINT block from others
        /// </summary>
        /// <param name="br"></param>
        public static void Disconnect(BlockReference br)
        {
            ConnectionPointReferenceUtil cp = new ConnectionPointReferenceUtil(br);
            if (cp.IsValid)
            {
                // Create/change GUID
                cp.Guid = Guid.NewGuid();
            }
            else
            {
                // Not valid JALRANIX_CONNECTION_POINTS
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    ErrorStatus.WrongObjectType);
            }
        }

        /// <summary>
        /// Determine whether a block is Connection point
        /// </summary>
        /// <param name="blkRef"></param>
        /// <returns></returns>
        public static bool IsConnectionPoint(BlockReference blkRef)
        {
            // IsValid catches its own exceptions, so this returns false rather than throwing for
            // ordinary blocks or malformed xdata.
            ConnectionPointReferenceUtil cp = new ConnectionPointReferenceUtil(blkRef);
            return cp.IsValid;
        }

        /// <summary>
        /// Create a BlockReference with xdata based on the JALRANIX_CONNECTION_POINT block definition in the database
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="btr"></param>
        /// <returns></returns>
        public static BlockReference CreateBlockReference(Transaction tr, BlockTableRecord btr)
        {
            // Get the block definition from the database
            ObjectId blkDefId = GetBlockTableRecordId(tr, btr.Database);
            // The definition must already exist, for example from CreateBlockTableRecord.
            // Otherwise NullObjectId is thrown.
            if (blkDefId == ObjectId.Null)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    ErrorStatus.NullObjectId);
            }
            else
            {
                // Create a block reference based on the block defintion
                BlockReference blkRef = new BlockReference(new Point3d(), blkDefId);
                btr.AppendEntity(blkRef);
                tr.AddNewlyCreatedDBObject(blkRef, true);
                // The xdata is written only after the reference is appended to btr and the
                // transaction. Only the GUID entry is set here, and IsValid also requires the "DWG
                // Handle" entry.
                ConnectionPointReferenceUtil cp = new ConnectionPointReferenceUtil(blkRef);
                cp.Guid = Guid.NewGuid();
                return blkRef;
            }
        }

        /// <summary>
        /// Reads name/value pairs from the Attribute elements of an XML file. This is the reverse
        /// of SaveProperties.
        /// </summary>
        public static Dictionary<string, string> LoadProperties(string strXmlFileName)
        {
            Dictionary<string, string> props = new Dictionary<string, string>();
            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs and entities referenced by the file are not fetched
            // while loading.
            doc.XmlResolver = null;
            doc.Load(strXmlFileName);

            // select the "connectionpoint/attributes/attribute"
            string strXPath = "//ConnectionPoint/Attributes/Attribute";
            foreach (XmlNode node in doc.SelectNodes(strXPath))
            {
                // get the "name" property
                string strName = string.Empty;
                XmlAttribute nameAttr = node.Attributes["name"];
                if (nameAttr != null)
                {
                    strName = nameAttr.Value;
                }
                
                // get the "value" property
                string strValue = string.Empty;
                XmlAttribute valueAttr = node.Attributes["value"];
                if (valueAttr != null)
                {
                    strValue = valueAttr.Value;
                }

                // Elements without a name, or with an empty one, are skipped. A missing value
                // becomes an empty string. A repeated name keeps the last value read.
                if (strName.Length > 0)
                {
                    // store JALRANIX_CONNECTION_POINT property read from xml file
                    props[strName] = strValue;
                }
            }

            return props;
        }

        /// <summary>
        /// Writes &lt;ConnectionPoint&gt;&lt;Attributes&gt;&lt;Attribute name=".."
        /// value=".."/&gt;…, the shape LoadProperties reads back. doc.Save replaces any existing
        /// file.
        /// </summary>
        public static void SaveProperties(string strXmlFileName, Dictionary<string, string> props)
        {
            XmlDocument doc = new XmlDocument();
            XmlElement element;

            // create root node "ConnectionPoint"
            XmlElement root = doc.CreateElement("ConnectionPoint");
            doc.AppendChild(root);

            // create child node "Attributes"
            XmlElement attributes = doc.CreateElement("Attributes");
            root.AppendChild(attributes);

            // set JALRANIX_CONNECTION_POINT properties to xml node depicted with name/value
            foreach (KeyValuePair<string, string> pair in props)
            {
                // create attribute node <Attribute name="xxx" value="xxx" />
                element = doc.CreateElement("Attribute");
                attributes.AppendChild(element);

                // create "name" and "value" attribute
                XmlAttribute attrName = doc.CreateAttribute("name");
                XmlAttribute attrValue = doc.CreateAttribute("value");

                // set value
                attrName.Value = pair.Key;
                attrValue.Value = pair.Value;

                // add attributes to node
                element.Attributes.Append(attrName);
                element.Attributes.Append(attrValue);
            }
            doc.Save(strXmlFileName);
        }

        #endregion

        #region Private static methods

        /// <summary>
        /// Add regapp table record
        /// </summary>
        /// <param name="tr"></param>
        /// <param name="dwg"></param>
        private static void AddRegAppTableRecord(Transaction tr, Database dwg)
        {
            // The application is registered only if it is not already present, so this is harmless
            // on repeated calls. Xdata under the block name can only be attached once the
            // application is registered.
            RegAppTable rat = (RegAppTable)tr.GetObject(dwg.RegAppTableId, OpenMode.ForWrite);
            if (!rat.Has(ConnectionPointManager.BlockName))
            {
                RegAppTableRecord ratr = new RegAppTableRecord();
                ratr.Name = ConnectionPointManager.BlockName;
                rat.Add(ratr);
                tr.AddNewlyCreatedDBObject(ratr, true);
            }
        }
        
        #endregion
    }


    public class ConnectionPointReferenceUtil
    {
        /// <summary>
        /// Key names used by SaveToXml and the xdata readers. GUID and "DWG Handle" are the two
        /// entries IsValid requires.
        /// </summary>
        internal static String strRegApp    = "RegAppName";
        internal static String strGuid      = "GUID";
        internal static String strAttachedTo= "DWG Handle";
        internal static String strLocation  = "Location";
        internal static String strDirection = "Direction";

        /// <summary>
        /// Every member reads or writes this one reference. The class holds no copy of its
        /// properties and re-reads the xdata on each access.
        /// </summary>
        protected BlockReference m_blkRef;

        /// <summary>
        /// The private parameterless constructor means an instance always wraps a block reference.
        /// </summary>
        private ConnectionPointReferenceUtil()
        {
        }

        public ConnectionPointReferenceUtil(BlockReference blkRef)
        {
            m_blkRef = blkRef;
        }

        public bool IsValid
        {
            get
            {
                try
                {
                    // Opens its own transaction to read the definition name, so this can run
                    // whether or not the caller has one open.
                    using (Transaction tr = m_blkRef.Database.TransactionManager.StartTransaction())
                    {
                        ObjectId btrId = m_blkRef.BlockTableRecord;
                        BlockTableRecord btr = (BlockTableRecord)tr.GetObject(btrId, OpenMode.ForRead);
                        // Contains rather than equality is used, so any definition whose name
                        // includes the block name passes this check.
                        if (!btr.Name.Contains(ConnectionPointManager.BlockName))
                        {
                            // Returning from inside the using block skips Commit, and disposing
                            // the uncommitted transaction aborts it. Nothing was modified, so
                            // nothing is lost.
                            return false;
                        }
                        tr.Commit();
                    }
                    
                    // GetProperties throws on non-string xdata or duplicate names. The catch below
                    // turns those cases, and a reference with no database, into false.
                    Dictionary<String, String> props = this.GetProperties();
                    if (!props.ContainsKey(ConnectionPointReferenceUtil.strGuid) ||
                     !props.ContainsKey(ConnectionPointReferenceUtil.strAttachedTo))
                    {
                        return false;
                    }
                }
                catch
                {
                    return false;
                }
                return true;
            }
        }

        public BlockReference BlockReference
        {
            get { return m_blkRef; }
        }

        public Point3d Position
        {
            get { return m_blkRef.Position; }
            set { m_blkRef.Position = value; }
        }

        public Vector3d Direction
        {
            // The direction is stored as the reference's normal vector, not as a separate xdata
            // entry.
            get { return m_blkRef.Normal; }
            set { m_blkRef.Normal = value; }
        }

        public String Name // get blockname
        {
            get
            {
                string name = string.Empty;
                Database dwg = m_blkRef.Database;
                using (Transaction tr = dwg.TransactionManager.StartTransaction())
                {
                    // Opens the definition in a separate transaction so only the name is returned.
                    // No open object escapes the using block.
                    BlockTableRecord blkDef = (BlockTableRecord)tr.GetObject(m_blkRef.BlockTableRecord, OpenMode.ForRead);
                    name = blkDef.Name;
                    tr.Commit();
                }
                return name;
            }
        }

        public System.Guid Guid
        {
            // Throws KeyNotFoundException if the GUID entry is missing, and FormatException if the
            // stored text is not a GUID.
            get { return new System.Guid(GetProperty(ConnectionPointReferenceUtil.strGuid)); }
            // The setter rewrites the whole xdata list through SetProperty, so the reference must
            // be open for write.
            set { SetProperty(ConnectionPointReferenceUtil.strGuid, value.ToString()); }
        }

        public Handle AttachedTo
        {
            // The stored text is parsed as base-16, for example "1A2F" gives handle value 6703.
            get { return new Handle(Convert.ToInt64(GetProperty(ConnectionPointReferenceUtil.strAttachedTo), 16)); }
            set { SetProperty(ConnectionPointReferenceUtil.strAttachedTo, value.ToString()); }
        }

        public Dictionary<String, String> GetProperties()
        {
            Dictionary<string, string> props = new Dictionary<string, string>();
            // Only xdata registered under the block name is read. Xdata belonging to other
            // applications is ignored.
            using (ResultBuffer rb = m_blkRef.GetXDataForApplication(ConnectionPointManager.BlockName))
            {
                if (rb != null)
                {
                    // Each string alternates roles: the first is a name and the next is its value.
                    // For example, "GUID", "abc", "DWG Handle", "1F" gives two entries. A trailing
                    // name with no value is dropped.
                    bool nameValueFlip = true;
                    string strName = string.Empty;
                    foreach (TypedValue tv in rb)
                    {
                        // The application-name entry at the head of the buffer is skipped without
                        // toggling, so pairing starts with the first string.
                        if (tv.TypeCode == (int)DxfCode.ExtendedDataRegAppName) continue; // Assume first to be Regapp

                        if (tv.TypeCode != (int)DxfCode.ExtendedDataAsciiString)
                        {
                            throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.InvalidDxfCode);
                        }
                        else if (nameValueFlip)
                        {
                            strName = tv.Value.ToString();
                        }
                        else  // value
                        {
                            // Dictionary.Add throws on a repeated name, which makes duplicate keys
                            // in the xdata an error rather than last-wins.
                            props.Add(strName, tv.Value.ToString());
                        }
                        nameValueFlip = !nameValueFlip;
                    }   
                }
            }
            return props;
        }
        
        /// <summary>
        /// Rebuilds this application's entire xdata from props, so any key missing from props is
        /// removed from the reference.
        /// </summary>
        public void SetProperties(Dictionary<String, String> props)
        {
            using (ResultBuffer rb = new ResultBuffer())
            {
                // RegApp name
                rb.Add(new TypedValue((int)DxfCode.ExtendedDataRegAppName, ConnectionPointManager.BlockName));
                foreach (KeyValuePair<string, string> pair in props)
                {
                    // Property name and value
                    rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pair.Key));
                    rb.Add(new TypedValue((int)DxfCode.ExtendedDataAsciiString, pair.Value));
                }
                // Assigning XData replaces the entries for the named application. This needs the
                // application registered and the reference open for write.
                m_blkRef.XData = rb;
            }
        }

        public string GetProperty(string propName)
        {
            // Throws KeyNotFoundException when the name is absent. There is no default value.
            return GetProperties()[propName];
        }

        public void SetProperty(string propName, string propValue)
        {
            // Read-modify-write: all current pairs are read, one is changed or added, and the
            // whole set is written back. Other entries are preserved this way.
            Dictionary <String, String> props = GetProperties();
            props[propName] = propValue;
            SetProperties(props);
        }

        /// <summary>
        /// Save xdata + location + direction to xml file
        /// </summary>
        public void SaveToXml(string strXmlFileName)
        {
            // Only a valid connection point can be exported. Otherwise the call throws before any
            // file is touched.
            if (!this.IsValid)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    ErrorStatus.WrongObjectType);
            }

            Dictionary<string, string> props = new Dictionary<string, string>();
            props[ConnectionPointReferenceUtil.strRegApp] = ConnectionPointManager.BlockName;
            // Location and Direction are stored as the ToString text of the point and vector.
            // LoadProperties returns them as strings and does not parse them.
            props[ConnectionPointReferenceUtil.strLocation] = Position.ToString();
            props[ConnectionPointReferenceUtil.strDirection] = Direction.ToString();

            // The xdata entries are copied last, so an xdata key that matches RegAppName, Location
            // or Direction overwrites the value set above.
            foreach (KeyValuePair<string, string> pair in GetProperties())
            {
                props[pair.Key] = pair.Value;
            }

            ConnectionPointManager.SaveProperties(strXmlFileName, props);
        }
    }
}
