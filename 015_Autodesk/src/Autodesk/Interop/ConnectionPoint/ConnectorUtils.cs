using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Windows.Forms;

using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Runtime;

using TransactionManager = Autodesk.AutoCAD.DatabaseServices.TransactionManager;

namespace Autodesk.Interop.ConnectionPoint
{
    public class ConnectorUtils
    {
        private static Dictionary<string, string> propertyNameGTL;
        private static string strDWGHandle = "DWG Handle";
        private static string strEndType = "End Type";
        private static string strFacing = "Facing";
        private static string strGUID = "GUID";
        private static string strPipeSize = "Pipe Size";
        private static string strPipeUnit = "Pipe Units";
        private static string strPressureClass = "Pressure Class";
        private static string strSchedule = "Schedule";
        private static string strDomain = "Domain";

        internal static string GetPropertyNameDisplayName(string propertyName)
        {
            if (propertyNameGTL == null)
            {
                propertyNameGTL = new Dictionary<string, string>();
                propertyNameGTL[strDWGHandle] = LocalResources.IDS_ABC_DEF_DWGHANDLE;
                propertyNameGTL[strEndType] = LocalResources.IDS_ABC_DEF_ENDTYPE;
                propertyNameGTL[strFacing] = LocalResources.IDS_ABC_DEF_FACING;
                propertyNameGTL[strGUID] = LocalResources.IDS_ABC_DEF_GUID;
                propertyNameGTL[strPipeSize] = LocalResources.IDS_ABC_DEF_PIPESIZE;
                propertyNameGTL[strPipeUnit] = LocalResources.IDS_ABC_DEF_PIPEUNITS;
                propertyNameGTL[strPressureClass] = LocalResources.IDS_ABC_DEF_PRESSURECLASS;
                propertyNameGTL[strSchedule] = LocalResources.IDS_ABC_DEF_SCHEDULE;
                propertyNameGTL[strDomain] = LocalResources.IDS_ABC_DOMAIN;
            }            
            if (propertyNameGTL.ContainsKey(propertyName))
            {
                return propertyNameGTL[propertyName];
            }
            else
            {
                return propertyName;
            }
        }

        public static string SubFix { get; private set; }

        private static bool IsConnector(object obj)
        {
            if (!(obj is BlockReference))
                return false;
            if (!(obj as BlockReference).Name.Equals(ConnectionPointManager.BlockName))
                return false;

            return true;
        }

        public static StringCollection GetHiddenProperties()
        {
            return new StringCollection { 
				ConnectionPointReferenceUtil.strRegApp, 
				ConnectionPointReferenceUtil.strGuid,
                ConnectionPointReferenceUtil.strAttachedTo,
				ConnectionPointReferenceUtil.strLocation,
				ConnectionPointReferenceUtil.strDirection
			};
        }

        public static void HighlightBlockRef(ObjectId id, TransactionManager tm)
        {
            object obj = tm.GetObject(id, OpenMode.ForWrite);
            if (IsConnector(obj))
            {
                (obj as BlockReference).Highlight();
            }
        }

        public static void CheckXrefForABC(TransactionManager tm, BlockTableRecord btr, ObjectIdCollection blockIds)
        {
            foreach (ObjectId itr_Id in btr)
            {
                Entity entity = tm.GetObject(itr_Id, OpenMode.ForRead) as Entity;
                if (entity != null)
                {
                    BlockReference br = entity as BlockReference;
                    if (br != null)
                    {
                        BlockTableRecord btrExp = (BlockTableRecord)tm.GetObject(br.BlockTableRecord, OpenMode.ForRead);
                        if (btrExp.Name.Contains(ConnectionPointManager.BlockName))
                        {
                            foreach (ObjectId id in btrExp.GetBlockReferenceIds(true, true))
                            {
                                blockIds.Add(id);
                            }
                        }
                    }
                }
            }
        }

        public static void SelectNestedBlock(string prompt, out ObjectId idBlock, out bool isFromXRef)
        {
            ObjectId rootId = ObjectId.Null;
            idBlock = GetNestedBlockId(prompt, out rootId);
            isFromXRef = IsFromXRef(rootId);
        }

        public static void SelectNestedBlock(string prompt, out ObjectId idBlock)
        {
            ObjectId rootId = ObjectId.Null;
            idBlock = GetNestedBlockId(prompt, out rootId);
        }

        private static bool IsFromXRef(ObjectId id)
        {
            if (id == ObjectId.Null)
                return false;

            bool bResult = false;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Autodesk.AutoCAD.DatabaseServices.TransactionManager tm = doc.Database.TransactionManager;
            Autodesk.AutoCAD.DatabaseServices.Transaction tr = tm.StartTransaction();
            try
            {
                BlockReference br = (BlockReference)tm.GetObject(id, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                BlockTableRecord btr = (BlockTableRecord)tm.GetObject(br.BlockTableRecord, Autodesk.AutoCAD.DatabaseServices.OpenMode.ForRead);
                bResult = btr.IsFromExternalReference;
                
                tr.Commit();
            }
            catch (System.Exception)
            {
                tr.Abort();
            }
            finally
            {
                tr.Dispose();
            }

            return bResult;
        }

        private static ObjectId GetNestedBlockId(string prompt, out ObjectId outSideObjId)
        {
            outSideObjId = ObjectId.Null;

            ObjectId result = ObjectId.Null;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

            PromptNestedEntityResult nestedTable = doc.Editor.GetNestedEntity(prompt);

            if (nestedTable.Status == PromptStatus.OK)
            {
                ObjectId[] idArray = nestedTable.GetContainers();

                ObjectId id = nestedTable.ObjectId;

                int length = idArray.Length;

                // Add self id
                ObjectId[] allIdArray = new ObjectId[length + 1];
                for (int i = 0; i < length; i++)
                {
                    ObjectId containerId = (ObjectId)idArray.GetValue(length - i - 1);
                    allIdArray.SetValue(containerId, i);
                }
                allIdArray.SetValue(id, length);

                FullSubentityPath path = new FullSubentityPath(allIdArray, new SubentityId());

                TransactionManager tm = doc.TransactionManager;
                using (Transaction tr = tm.StartTransaction())
                {
                    outSideObjId = (ObjectId)allIdArray.GetValue(0);

                    Entity ent = ((Entity)tm.GetObject(outSideObjId, OpenMode.ForRead));
                    ent.Highlight(path, false);

                    for (int i = 0; i < length + 1; i++)
                    {
                        ObjectId fullId = (ObjectId)allIdArray.GetValue(i);
                        object obj = tm.GetObject(fullId, OpenMode.ForRead);
                        if (obj is BlockReference && (obj as BlockReference).Name.Contains(ConnectionPointManager.BlockName))
                        {
                            result = fullId;
                            break;
                        }
                    }

                    tr.Commit();
                }
            }

            return result;
        }

        public static bool EditConnector(string prompt)
        {
            bool bEdited = false;

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;

            TransactionManager tm = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.WorkingDatabase.TransactionManager;
            Transaction tr = tm.StartTransaction();
            
            try
            {
                ObjectId id;
                bool isFromXRef;

                SelectNestedBlock(prompt, out id, out isFromXRef);
                if (id.IsNull) return bEdited;

                Object obj = tm.GetObject(id, OpenMode.ForWrite);
                if (!(obj is BlockReference)) return bEdited;

                BlockReference br = obj as BlockReference;

                ConnectionPointReferenceUtil cpru = new ConnectionPointReferenceUtil(br);

                if (cpru.IsValid)
                {
                    Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(new AttributeEditor(br, isFromXRef));
                }
                tr.Commit();
                bEdited = true;
            }
            catch
            {
                tr.Abort();
            }
            finally
            {
                tr.Dispose();
            }

            ed.Regen();

            return bEdited;
        }

        public static List<BindingObject> LoadNominalSizes(Autodesk.AutoCAD.DatabaseServices.Unit unit)
        {
            List<BindingObject> bindingObjects = new List<BindingObject>();

            string p = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, System.Threading.Thread.CurrentThread.CurrentUICulture.Name.ToString(), string.Format("{0}.xml", ConnectionPointManager.FileName));
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.Load(p);

            SubFix = string.Empty;

            string xpath = string.Empty;


            if (unit == Autodesk.AutoCAD.DatabaseServices.Unit.English)
            {
                xpath = "//ConnectionPoint/PickListValues/NominalSizes/Imperial/Value";
                SubFix = "\"";
            }
            else if (unit == Autodesk.AutoCAD.DatabaseServices.Unit.Metric)
            {
                xpath = "//ConnectionPoint/PickListValues/NominalSizes/Metric/Value";
                SubFix="mm";
            }

            if (!string.IsNullOrEmpty(xpath))
            {                
                System.Xml.XmlNode node = doc.SelectSingleNode(xpath);
                if (node != null)
                {
                    foreach (string itemValue in node.InnerText.Split(new[] { ',' }, StringSplitOptions.None))
                    {
                        BindingObject bindingObj = new BindingObject();

                        bindingObj.ValueMember = itemValue.Trim();
                        bindingObj.DisplayMember = BindingObject.GetNDFormatValue(itemValue.Trim());

                        bindingObjects.Add(bindingObj);
                    }
                }
            }

            return bindingObjects;        
        }

        public static List<BindingObject> LoadUints()
        {
            return new List<BindingObject>
			{
				new BindingObject{ DisplayMember =  LocalResources.IDS_ABC_IMPERIAL , ValueMember =  LocalResources.IDS_ABC_IMPERIAL },
				new BindingObject{ DisplayMember =  LocalResources.IDS_ABC_METRIC , ValueMember =  LocalResources.IDS_ABC_METRIC }
			};
        }

        public static List<BindingObject> LoadEndTypes()
        {
            List<BindingObject> bindingObjects = new List<BindingObject>();
            string p = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, System.Threading.Thread.CurrentThread.CurrentUICulture.Name.ToString(), string.Format("{0}.xml", ConnectionPointManager.FileName));
            System.Xml.XmlDocument xmlDocument = new System.Xml.XmlDocument();
            xmlDocument.Load(p);
            string xpath = "//ConnectionPoint/PickListValues/EndTypes/EndType";
            foreach (System.Xml.XmlNode node in xmlDocument.SelectNodes(xpath))
            {
                BindingObject bindingObject = new BindingObject();
                bindingObject.ValueMember = node.Attributes[0].Value.Trim();
                bindingObject.DisplayMember = node.Attributes[1].Value.Trim();
                bindingObjects.Add(bindingObject);
            }
            return bindingObjects;
        }
    }

    public class BindingObject
    {
        public string ValueMember { get; set; }

        public string DisplayMember { get; set; }

        public override bool Equals(object obj)
        {
            BindingObject subBindingObject = obj as BindingObject;
            if (subBindingObject == null)
                return false;
            return (ValueMember == subBindingObject.ValueMember);
        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        public static string GetNDFormatValue(string value)
        {
            return string.Format("{0} {1}", value, ConnectorUtils.SubFix);
        }
    }

    #region Resources

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal class LocalResources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal LocalResources()
        {
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if ((resourceMan == null))
                {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Autodesk.Interop.ConnectionPoint.LocalResources", typeof(LocalResources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture
        {
            get
            {
                return resourceCulture;
            }
            set
            {
                resourceCulture = value;
            }
        }

        internal static System.Drawing.Bitmap ChovrenDown
        {
            get
            {
                object obj = ResourceManager.GetObject("ChovrenDown", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static System.Drawing.Bitmap ChovrenUp
        {
            get
            {
                object obj = ResourceManager.GetObject("ChovrenUp", resourceCulture);
                return ((System.Drawing.Bitmap)(obj));
            }
        }

        internal static string IDS_ABC_BLOCK_NULL
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_BLOCK_NULL", resourceCulture);
            }
        }

        internal static string IDS_ABC_CMD
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_CMD", resourceCulture);
            }
        }

        internal static string IDS_ABC_CONNECT_FAILD
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_CONNECT_FAILD", resourceCulture);
            }
        }

        internal static string IDS_ABC_CONNECT_SUCCEED
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_CONNECT_SUCCEED", resourceCulture);
            }
        }

        internal static string IDS_ABC_CONNECTION_STATUS
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_CONNECTION_STATUS", resourceCulture);
            }
        }

        internal static string IDS_ABC_CONNECTOR_SELECT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_CONNECTOR_SELECT", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEBUG_KEYWORDS
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEBUG_KEYWORDS", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEBUG_PROMPT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEBUG_PROMPT", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_DWGHANDLE
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_DWGHANDLE", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_ENDTYPE
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_ENDTYPE", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_FACING
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_FACING", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_GUID
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_GUID", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_PIPESIZE
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_PIPESIZE", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_PIPEUNITS
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_PIPEUNITS", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_PRESSURECLASS
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_PRESSURECLASS", resourceCulture);
            }
        }

        internal static string IDS_ABC_DEF_SCHEDULE
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DEF_SCHEDULE", resourceCulture);
            }
        }

        internal static string IDS_ABC_DIR_POINT1
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DIR_POINT1", resourceCulture);
            }
        }

        internal static string IDS_ABC_DIR_POINT2
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DIR_POINT2", resourceCulture);
            }
        }

        internal static string IDS_ABC_DISCONNECT_FAILD
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DISCONNECT_FAILD", resourceCulture);
            }
        }

        internal static string IDS_ABC_DISCONNECT_SUCCEED
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DISCONNECT_SUCCEED", resourceCulture);
            }
        }

        internal static string IDS_ABC_DOMAIN
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_DOMAIN", resourceCulture);
            }
        }

        internal static string IDS_ABC_ERR_INPUT_ND
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_ERR_INPUT_ND", resourceCulture);
            }
        }

        internal static string IDS_ABC_GRID_COL_NAME
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_GRID_COL_NAME", resourceCulture);
            }
        }

        internal static string IDS_ABC_GRID_COL_VALUE
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_GRID_COL_VALUE", resourceCulture);
            }
        }

        internal static string IDS_ABC_HIGHLIGHT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_HIGHLIGHT", resourceCulture);
            }
        }

        internal static string IDS_ABC_HIGHLIGHT_EXCEPTION
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_HIGHLIGHT_EXCEPTION", resourceCulture);
            }
        }

        internal static string IDS_ABC_IMPERIAL
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_IMPERIAL", resourceCulture);
            }
        }

        internal static string IDS_ABC_INSERT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_INSERT", resourceCulture);
            }
        }

        internal static string IDS_ABC_INSERT_ENGDATA_ADD
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_INSERT_ENGDATA_ADD", resourceCulture);
            }
        }

        internal static string IDS_ABC_INSERT_PICKPOINT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_INSERT_PICKPOINT", resourceCulture);
            }
        }

        internal static string IDS_ABC_INSERT_PROMPT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_INSERT_PROMPT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_CHANGE
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_CHANGE", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_CONNECT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_CONNECT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_DISCONNECT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_DISCONNECT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_EDIT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_EDIT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_EXPORT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_EXPORT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_HIGHLIGHT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_HIGHLIGHT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_INSERT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_INSERT", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_LIST
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_LIST", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_OFF
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_OFF", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_ON
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_ON", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORD_YES
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORD_YES", resourceCulture);
            }
        }

        internal static string IDS_ABC_KEYWORDS_YES_NO
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_KEYWORDS_YES_NO", resourceCulture);
            }
        }

        internal static string IDS_ABC_LIST
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_LIST", resourceCulture);
            }
        }

        internal static string IDS_ABC_LIST_FAILD
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_LIST_FAILD", resourceCulture);
            }
        }

        internal static string IDS_ABC_METRIC
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_METRIC", resourceCulture);
            }
        }

        internal static string IDS_ABC_PRESS_ANY_KEY
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_PRESS_ANY_KEY", resourceCulture);
            }
        }

        internal static string IDS_ABC_RELEASE_KEYWORDS
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_RELEASE_KEYWORDS", resourceCulture);
            }
        }

        internal static string IDS_ABC_RELEASE_PROMPT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_RELEASE_PROMPT", resourceCulture);
            }
        }

        internal static string IDS_ABC_THAT_CONNECTOR_SELECT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_THAT_CONNECTOR_SELECT", resourceCulture);
            }
        }

        internal static string IDS_ABC_THIS_CONNECTOR_SELECT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_THIS_CONNECTOR_SELECT", resourceCulture);
            }
        }

        internal static string IDS_ABC_TOOLTIP
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_TOOLTIP", resourceCulture);
            }
        }

        internal static string IDS_ABC_TOOLTIPS_KEYWORDS
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_TOOLTIPS_KEYWORDS", resourceCulture);
            }
        }

        internal static string IDS_ABC_TOOLTIPS_PROMPT
        {
            get
            {
                return ResourceManager.GetString("IDS_ABC_TOOLTIPS_PROMPT", resourceCulture);
            }
        }
    }

    #endregion
}
