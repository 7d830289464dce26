/*
 * Adds two AutoCAD commands for working with connector blocks. ACPTOOLTIPS switches tooltips on or
 * off through a keyword prompt. AUTODESKCONNECTIONPOINT asks for a keyword and passes control to
 * one of eight private handlers: insert, edit, change, connect, disconnect, list, export or
 * highlight. Most handlers follow the same pattern: start a transaction on the working database,
 * let the user pick a block through ConnectorUtils.SelectNestedBlock, wrap it in
 * ConnectionPointReferenceUtil, then commit, abort or dispose the transaction. The class keeps no
 * fields, so handlers share nothing between calls except the drawing itself.
 */
using System;
using System.Collections.Specialized;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Collections.Generic;
using Autodesk.Interop.ConnectionPoint;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using Exception = System.Exception;
using TransactionManager = Autodesk.AutoCAD.DatabaseServices.TransactionManager;

/// <summary>
/// Implements IExtensionApplication so AutoCAD can load the assembly; the commands are registered
/// through their CommandMethod attributes, not in Initialize.
/// </summary>
public class ConnectorCmds : IExtensionApplication
{
    #region Interface Methods

    /// <summary>
    /// Does nothing at load time; no setup is needed before the commands run.
    /// </summary>
    public void Initialize()
    {}

    /// <summary>
    /// Does nothing at unload; no resources are held between commands.
    /// </summary>
    public void Terminate()
    {}

    #endregion

    /// <summary>
    /// This command provide methods to set the tooltips show mode.
    /// </summary>
    [CommandMethod("SelriTra", "ACPTOOLTIPS", "ACPTOOLTIPS", CommandFlags.Modal, null, null, "ACPTOOLTIPS")]
    public void ABCTooltips()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

        // The current state becomes the default keyword, so pressing Enter at the prompt keeps
        // tooltips as they are.
        string onoff = Tooltips.IsOn ? LocalResources.IDS_ABC_KEYWORD_ON : LocalResources.IDS_ABC_KEYWORD_OFF;
        
        PromptKeywordOptions switchOption = new PromptKeywordOptions(LocalResources.IDS_ABC_TOOLTIPS_PROMPT, LocalResources.IDS_ABC_TOOLTIPS_KEYWORDS);
        switchOption.Keywords.Default = onoff;        

        // Status is not checked here; any string other than the two keywords, including the result
        // of a cancelled prompt, leaves tooltips unchanged.
        string strInput = ed.GetKeywords(switchOption).StringResult;
               
        if (LocalResources.IDS_ABC_KEYWORD_ON == strInput)
        {                
            Tooltips.TurnOn();
        }
        else if (LocalResources.IDS_ABC_KEYWORD_OFF == strInput)
        {
            Tooltips.TurnOff();
        }        
    }

    /// <summary>
    /// This command provide methods to create, update and delete connection points on the target AutoCAD block which imported in the Autodesk Connectivity Add-in.
    /// </summary>
    [CommandMethod("SelriTra", "AUTODESKCONNECTIONPOINT", "AUTODESKCONNECTIONPOINT", CommandFlags.Modal, null, null, "AUTODESKCONNECTIONPOINT")]
    public void ABCCommand()
    {
        // Exceptions that escape a handler are shown in a message box, with the exception source
        // as caption; most handlers catch their own errors, so few reach this point.
        try
        {
            Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

            PromptKeywordOptions switchOption = new PromptKeywordOptions(LocalResources.IDS_ABC_RELEASE_PROMPT, LocalResources.IDS_ABC_RELEASE_KEYWORDS);
            string strInput = ed.GetKeywords(switchOption).StringResult;

            // These are separate if statements, but the keywords differ, so at most one handler
            // runs; input that matches none does nothing.
            if (LocalResources.IDS_ABC_KEYWORD_INSERT == strInput)
            {
                ABCInsert();
            }
            if (LocalResources.IDS_ABC_KEYWORD_EDIT == strInput)
            {
                ABCEdit();
            }
            if (LocalResources.IDS_ABC_KEYWORD_CHANGE == strInput)
            {
                ABCNormal();
            }
            if (LocalResources.IDS_ABC_KEYWORD_CONNECT == strInput)
            {
                ABCConnect();
            }
            if (LocalResources.IDS_ABC_KEYWORD_DISCONNECT == strInput)
            {
                ABCDisconnect();
            }
            if (LocalResources.IDS_ABC_KEYWORD_LIST == strInput)
            {
                ABCList();
            }
            if (LocalResources.IDS_ABC_KEYWORD_EXPORT == strInput)
            {
                ABCExport();
            }
            if (LocalResources.IDS_ABC_KEYWORD_HIGHLIGHT == strInput)
            {
                ABCHighlight();
            }
        }
        catch (Exception ex)
        {
            MessageBox.Show(ex.Message, ex.Source);
        }
    }

    /// <summary>
    /// @brief  Create connector on the target autocad block which which has been imported into autodesk connectivity add-in for reference.
    ///         It required users picked block for connection, and pick one point for the connector, and also pick a direction point and a reference focus point to define direction.
    /// </summary>
    private void ABCInsert()
    {
        // Holds the block the user picks, whose handle becomes the new connector's AttachedTo
        // value.
        ObjectId Id = ObjectId.Null;                
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
        Database db = HostApplicationServices.WorkingDatabase;
        TransactionManager transManager = db.TransactionManager;
        // The transaction starts before any prompt. Each early return below still passes through
        // finally, and disposing an uncommitted transaction rolls it back, so a cancelled prompt
        // also undoes a block definition created just before it.
        Transaction trans = transManager.StartTransaction();

        try
        {
            // The connector block definition must exist before a reference to it can be made; if
            // it is neither found nor created, the command stops.
            if (ConnectionPointManager.GetBlockTableRecordId(trans, db) == ObjectId.Null)
            {
                if (ConnectionPointManager.CreateBlockTableRecord(trans, db) == ObjectId.Null)
                {
                    return;
                }
            }

            ed.WriteMessage(LocalResources.IDS_ABC_INSERT + "\r\n");

            //Get the block table from the drawing 
            BlockTable blkTbl = (BlockTable)transManager.GetObject(db.BlockTableId, OpenMode.ForRead, false);
            // Model space is opened for write because it is passed to CreateBlockReference
            // together with the transaction.
            BlockTableRecord modelSpaceRcd = (BlockTableRecord)transManager.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForWrite, false);

            PromptSelectionOptions selectionOption = new PromptSelectionOptions();
            selectionOption.MessageForAdding = "\n" + LocalResources.IDS_ABC_INSERT_PROMPT;
            // With both options set, one pick ends the selection, so only one object can come
            // back.
            selectionOption.SinglePickInSpace = true;
            selectionOption.SingleOnly = true;
            PromptSelectionResult selectionRst = ed.GetSelection(selectionOption);
            if (selectionRst.Status != PromptStatus.OK)
            {
                return;
            }
            // A status of OK guarantees at least one selected id, so index 0 is present.
            Id = selectionRst.Value.GetObjectIds()[0];
            
            //Pick point to insert the connector
            PromptPointResult pkPTRst = ed.GetPoint("\n" + LocalResources.IDS_ABC_INSERT_PICKPOINT);
            if (pkPTRst.Status != PromptStatus.OK)
            {
                return;
            }

            //Pick point to decide the direction of this connector
            PromptPointResult dirPTRst = ed.GetPoint("\n" + LocalResources.IDS_ABC_DIR_POINT1);
            // Three points are needed: the insertion point, then two points whose difference gives
            // the direction the connector faces.
            if (dirPTRst.Status != PromptStatus.OK)
            {
                return;
            }

            //Pick point to decide the direction of this connector
            PromptPointResult refPTRst = ed.GetPoint("\n" + LocalResources.IDS_ABC_DIR_POINT2);
            if (refPTRst.Status != PromptStatus.OK)
            {
                return;
            }

            // The reference is created only after every prompt has succeeded, so a cancel never
            // leaves a half-made connector.
            BlockReference blkRef = ConnectionPointManager.CreateBlockReference(trans, modelSpaceRcd);
            ConnectionPointReferenceUtil utilRef = new ConnectionPointReferenceUtil(blkRef);

            //Calculate the angle between the Z axis and the center point, then rotate the Block.
            Vector3d vectorPT = dirPTRst.Value.GetVectorTo(refPTRst.Value);
            // The angle between the picked direction and Z drives the rotation. Example: from
            // (0,0,0) to (1,0,0) gives v=(1,0,0) and angle π/2; the axis Z×X=Y, and rotating Z by
            // 90° about Y turns it into X, so the block's Z axis ends up along the picked
            // direction.
            double angle = vectorPT.GetAngleTo(Vector3d.ZAxis);
            // When v lies along Z, the cross product is zero and cannot serve as an axis, so a
            // perpendicular of v is used instead; the angle is then 0 or π.
            Vector3d axis = vectorPT.X == 0 && vectorPT.Y == 0 ? vectorPT.GetPerpendicularVector() : Vector3d.ZAxis.CrossProduct(vectorPT);
            // The rotation is about the origin, so the position is set afterwards and the rotation
            // cannot shift the insertion point.
            blkRef.TransformBy(Matrix3d.Rotation(angle, axis, Point3d.Origin));
            blkRef.Position = pkPTRst.Value;

            //Attatched to the target block
            utilRef.AttachedTo = Id.Handle;

            //save data with associated geometry
            Dictionary<string, string> properties = utilRef.GetProperties();
            // Builds <assembly folder>\<UI culture name>\<FileName>.xml. For example, under the
            // en-US culture the file is read from the en-US subfolder next to the assembly.
            string filePath = Path.Combine(Path.GetDirectoryName(Assembly.GetAssembly(this.GetType()).Location), Thread.CurrentThread.CurrentUICulture.Name.ToString(), 
                string.Format("{0}.xml", ConnectionPointManager.FileName));
            Dictionary<string, string> engineeringData = null;
            if (File.Exists(filePath))
            {
                engineeringData = ConnectionPointManager.LoadProperties(filePath);
            }

            // The yes/no prompt appears only when the file exists and gives at least one entry;
            // otherwise the connector keeps its default properties.
            if (engineeringData != null && engineeringData.Count > 0)
            {
                PromptKeywordOptions switchOption = new PromptKeywordOptions("\n" + LocalResources.IDS_ABC_INSERT_ENGDATA_ADD, LocalResources.IDS_ABC_KEYWORDS_YES_NO);

                if (LocalResources.IDS_ABC_KEYWORD_YES == ed.GetKeywords(switchOption).StringResult)
                {
                    // Hidden properties should not be applied on the block.
                    StringCollection hiddenProperties = ConnectorUtils.GetHiddenProperties();                    
                    // Each loaded entry adds a new key or overwrites an existing one, except keys
                    // listed as hidden.
                    foreach (KeyValuePair<string, string> pair in engineeringData)
                    {                        
                        if (!hiddenProperties.Contains(pair.Key))
                        {
                            properties[pair.Key] = pair.Value;
                        }
                    }

                    // Properties are written back only when the user answers yes; otherwise the
                    // reference is committed with its defaults.
                    utilRef.SetProperties(properties);
                }
            }

           trans.Commit();
        }
        catch
        {
            // Any exception rolls back the whole insert, including the new reference and any new
            // block definition. The error is swallowed, so the dispatcher shows no message.
            trans.Abort();
            return;
        }
        finally
        {
            trans.Dispose();
        }
    }

    /// <summary>
    /// This mehtod will edit properities and name of connector.
    /// </summary>
    private void ABCEdit()
    {
        // Selection, property editing and saving are all handled by ConnectorUtils.EditConnector,
        // which receives the selection prompt.
        ConnectorUtils.EditConnector("\n" + LocalResources.IDS_ABC_CONNECTOR_SELECT);      
    }

    /// <summary>
    /// This method will export the engineering data and geometry for the connector.
    /// </summary>
    private void ABCExport()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
        TransactionManager transMgr = HostApplicationServices.WorkingDatabase.TransactionManager;
        Transaction transaction = transMgr.StartTransaction();
        try
        {
            //To select a block reference belongs to the current database
            ObjectId blkRefId;
            // A null id means nothing usable was picked, and the command stops without further
            // prompts.
            ConnectorUtils.SelectNestedBlock("\n" + LocalResources.IDS_ABC_CONNECTOR_SELECT, out blkRefId);
            if (blkRefId.IsNull)
                return;

            DBObject dbObj = transMgr.GetObject(blkRefId, OpenMode.ForRead);
            if (!(dbObj is BlockReference))
                return;

            ConnectionPointReferenceUtil connRef = new ConnectionPointReferenceUtil(dbObj as BlockReference);
            // Blocks that are not valid connectors are skipped silently, and the read-only
            // transaction is still committed.
            if (connRef.IsValid)
            {
                // The variable holds a full file path, not a folder: <assembly
                // folder>\<culture>\<FileName>_<guid>.xml. One file is written per connector Guid,
                // so exporting the same connector again targets the same file.
                string directory = Path.Combine(Path.GetDirectoryName(Assembly.GetAssembly(this.GetType()).Location), Thread.CurrentThread.CurrentUICulture.Name.ToString(),
                   string.Format("{0}_{1}.xml", ConnectionPointManager.FileName, connRef.Guid.ToString()));
                connRef.SaveToXml(directory);
            }

            transaction.Commit();
        }
        catch
        {
            transaction.Abort();
        }
        finally
        {
            transaction.Dispose();
        }

        //Regenerate this drawing database
        ed.Regen();
    }

    /// <summary>
    /// This method will change the postion and orientation of connector.
    /// </summary>
    private void ABCNormal()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
        TransactionManager transMgr = HostApplicationServices.WorkingDatabase.TransactionManager;
        Transaction transaction = transMgr.StartTransaction();
        try
        {
            //To select a block reference belongs to the current database
            ObjectId blkRefId;
            ConnectorUtils.SelectNestedBlock("\n" + LocalResources.IDS_ABC_CONNECTOR_SELECT, out blkRefId);
            if (blkRefId.IsNull)
                return;

            // The reference is opened for write because its normal, position and rotation change
            // below.
            DBObject dbObj = transMgr.GetObject(blkRefId, OpenMode.ForWrite);
            if (!(dbObj is BlockReference))
                return;
            
            //判断要修改的点是否是连接符
            BlockReference blkRef = dbObj as BlockReference;
            // Only blocks that ConnectionPointReferenceUtil reports as valid connectors are
            // reoriented; any other block is left alone.
            ConnectionPointReferenceUtil connRef = new ConnectionPointReferenceUtil(blkRef);
            if (!connRef.IsValid)
            {
                return;
            }

            //Pick the center point and another random point to define the direction.
            PromptPointResult dirPTRst = ed.GetPoint("\n" + LocalResources.IDS_ABC_DIR_POINT1);
            if (dirPTRst.Status != PromptStatus.OK)
            {
                return;
            }

            //Pick point to decide the direction of this connector
            PromptPointResult refPTRst = ed.GetPoint("\n" + LocalResources.IDS_ABC_DIR_POINT2);
            if (refPTRst.Status != PromptStatus.OK)
            {
                return;
            }

            //Calculate the angle between the Z axis and the center point, then rotate the Block.
            Point3d pos = blkRef.Position;
            // The current position is saved so the connector stays where it is while its
            // orientation is rebuilt.
            Vector3d nor = blkRef.Normal;
                        
            // Resetting the normal to Z and moving the block to the origin clears the old
            // orientation, so the rotation below gives the same result as in insert and depends
            // only on the two new points.
            blkRef.Normal = Vector3d.ZAxis;
            blkRef.Position = Point3d.Origin;

            Vector3d vectorPT = dirPTRst.Value.GetVectorTo(refPTRst.Value);
            double angle = vectorPT.GetAngleTo(Vector3d.ZAxis);
            Vector3d axis = vectorPT.X == 0 && vectorPT.Y == 0 ? vectorPT.GetPerpendicularVector() : Vector3d.ZAxis.CrossProduct(vectorPT);
            blkRef.TransformBy(Matrix3d.Rotation(angle, axis, Point3d.Origin));

            // Restoring the saved position after rotating about the origin keeps the connector at
            // its original location.
            blkRef.Position = pos;

            transaction.Commit();
        }
        catch
        {
            transaction.Abort();
        }
        finally
        {
            transaction.Dispose();
        }

        // Regen runs even when the command was cancelled or failed, because it sits outside the
        // try block.
        ed.Regen();
    }

    /// <summary>
    /// Connect a connector to the other block with the same guid
    /// </summary>
    private void ABCConnect()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;

        try
        {
            //To select a block reference belongs to the current database, will be defined as body block Id
            ObjectId blkRefId1;
            // The first pick is passed as the first argument to ConnectionPointManager.Connect and
            // the second pick as the second, so the order of the prompts matters.
            ConnectorUtils.SelectNestedBlock("\n " + LocalResources.IDS_ABC_THIS_CONNECTOR_SELECT, out blkRefId1);
            if (blkRefId1.IsNull)
                return;

            //To select a block reference belongs to current database, will be defined as connection point block Id
            ObjectId blkRefId2;
            ConnectorUtils.SelectNestedBlock("\n " + LocalResources.IDS_ABC_THAT_CONNECTOR_SELECT, out blkRefId2);
            if (blkRefId2.IsNull)
                return;

            //Do connect                                              
            ConnectionPointManager.Connect(blkRefId1, blkRefId2);

            // The success message is printed only when Connect returns without throwing; any
            // exception prints the failure text instead.
            ed.WriteMessage("\n " + LocalResources.IDS_ABC_CONNECT_SUCCEED + "\r\n");
        }
        catch
        {
            ed.WriteMessage("\n " + LocalResources.IDS_ABC_CONNECT_FAILD + "\r\n");
        }

        ed.Regen();
    }

    /// <summary>
    /// Disconnect a connector from the other block(s) with the same guid.
    /// </summary>
    private void ABCDisconnect()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
        
        try
        {
            //To select a block reference belongs to the current database
            ObjectId blkRefId;
            // Disconnect takes a single block; which other blocks are released is decided inside
            // ConnectionPointManager.Disconnect.
            ConnectorUtils.SelectNestedBlock("\n" + LocalResources.IDS_ABC_CONNECTOR_SELECT, out blkRefId);
            if (blkRefId.IsNull)
                return;

            //Try to disconnect that is connected with our connection point blocks.
            ConnectionPointManager.Disconnect(blkRefId);

            // Reached only when Disconnect did not throw.
            ed.WriteMessage("\n " + LocalResources.IDS_ABC_DISCONNECT_SUCCEED + "\r\n");
        }
        catch
        {
            ed.WriteMessage("\n " + LocalResources.IDS_ABC_DISCONNECT_FAILD + "\r\n");
        }

        //Regenerate this drawing database
        ed.Regen();
    }

    /// <summary>
    /// Get the engineering data for the generic component AutoCAD block of the instance selected
    /// </summary>
    private void ABCList()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
        TransactionManager transMgr = HostApplicationServices.WorkingDatabase.TransactionManager;
        Transaction transaction = transMgr.StartTransaction();

        try
        {
            ed.WriteMessage(LocalResources.IDS_ABC_LIST + "\r\n");

            //To select a block reference belongs to the current database
            ObjectId blkRefId;
            ConnectorUtils.SelectNestedBlock("\n" + LocalResources.IDS_ABC_CONNECTOR_SELECT, out blkRefId);
            if (blkRefId.IsNull)
                return;

            DBObject dbObj = transMgr.GetObject(blkRefId, OpenMode.ForRead);
            if (!(dbObj is BlockReference))
                return;

            ConnectionPointReferenceUtil connRef = new ConnectionPointReferenceUtil(dbObj as BlockReference);
            if (!connRef.IsValid)
            {
                return;
            }

            // Prints a header with the connector block name, then one line for each property.
            ed.WriteMessage("\r\n {0}\r\n", ConnectionPointManager.BlockName);
            Dictionary<string, string> properties = connRef.GetProperties();
            foreach (KeyValuePair<string, string> pair in properties)
            {
                // Property keys are mapped to display names for output; the values are printed
                // unchanged.
                string displayName = ConnectorUtils.GetPropertyNameDisplayName(pair.Key);
                ed.WriteMessage(" {0}: {1}\r\n", displayName, pair.Value);
            }

            transaction.Commit();
        }
        catch
        {
            // Any failure prints the failure text and rolls back; nothing is changed here, so the
            // rollback has no effect on the drawing.
            ed.WriteMessage(LocalResources.IDS_ABC_LIST_FAILD + "\r\n");
            transaction.Abort();
        }
        finally
        {
            transaction.Dispose();
        }

        //Regenerate this drawing database
        ed.Regen();
    }

    /// <summary>
    /// This method will highlight the connection point show the connection point block or its attached block whoes guid are the same.
    /// </summary>
    private void ABCHighlight()
    {
        Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
        Database db = HostApplicationServices.WorkingDatabase;
        TransactionManager transMgr = db.TransactionManager;
        Transaction transaction = transMgr.StartTransaction();

        try
        {
            ed.WriteMessage(LocalResources.IDS_ABC_HIGHLIGHT + "\r\n");

            // Stays Null when model space holds no external reference. When there are several, the
            // loop below keeps only the last one found, and that reference is used as the root of
            // every highlight path.
            ObjectId instanceId = ObjectId.Null;
            BlockTable blkTbl = (BlockTable)transMgr.GetObject(db.BlockTableId, OpenMode.ForRead, false);
            // Scans model space before the selection prompt, looking for references whose
            // definition comes from an external reference.
            foreach (ObjectId xref in (BlockTableRecord)transMgr.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForRead))
            {
                Entity s = transMgr.GetObject(xref, OpenMode.ForRead) as Entity;
                if (s != null)
                {
                    BlockReference xrefRef = s as BlockReference;
                    if (xrefRef != null)
                    {
                        ObjectId blkId = xrefRef.BlockTableRecord;
                        BlockTableRecord blkRd = transMgr.GetObject(blkId, OpenMode.ForRead) as BlockTableRecord;
                        // Only references to xref definitions count; ordinary block references are
                        // ignored.
                        if (blkRd != null && blkRd.IsFromExternalReference == true)
                        {
                            instanceId = xrefRef.ObjectId;
                        }
                    }
                }
            }

            //To select a block reference belongs to the current database
            ObjectId blkRefId;
            ConnectorUtils.SelectNestedBlock("\n" + LocalResources.IDS_ABC_CONNECTOR_SELECT, out blkRefId);
            if (blkRefId.IsNull)
                return;

            DBObject dbObj = transMgr.GetObject(blkRefId, OpenMode.ForWrite);
            if (!(dbObj is BlockReference))
                return;

            BlockReference blRef = dbObj as BlockReference;
            // Here a block counts as a connector when its name contains the connector block name,
            // rather than through IsValid.
            if (!blRef.Name.Contains(ConnectionPointManager.BlockName))
                return;

            ConnectionPointReferenceUtil connRef = new ConnectionPointReferenceUtil(blRef);
            string uuid = connRef.Guid.ToString();
            Handle hEntity = connRef.AttachedTo;            
            // The handle is resolved in the database that owns the selected reference, which may
            // be an xref database rather than the drawing.
            ObjectId id = blRef.Database.GetObjectId(false, hEntity, 0);                                                
            dbObj = transMgr.GetObject(id, OpenMode.ForWrite);
            Entity entity = dbObj as Entity;            
            // An entity in the host drawing is highlighted directly. An entity inside an xref is
            // highlighted through a path that starts at the xref instance in model space.
            if(entity.Database == db)
            {
                entity.Highlight();
            }
            else
            {
                // set the path                
                ObjectId[] path = { instanceId, entity.ObjectId };                
                // The path runs from the xref instance to the nested entity; an empty SubentityId
                // means the whole entity is highlighted.
                FullSubentityPath subPath = new FullSubentityPath(path, new SubentityId());
                // highlight                
                dbObj = transMgr.GetObject(instanceId, OpenMode.ForRead);
                (dbObj as Entity).Highlight(subPath, false);
            }            

            ObjectIdCollection briRefCol = new ObjectIdCollection();
            BlockTableRecord record =null;
            // Walks every block table record: the connector definition gives its references
            // directly, and each xref record is passed to CheckXrefForABC together with the
            // collection.
            foreach (ObjectId child in blkTbl)
            {
                record = transMgr.GetObject(child, OpenMode.ForRead, false) as BlockTableRecord;   
                if (record.Name == ConnectionPointManager.BlockName)
                {
                    // This assignment replaces the collection, so ids added from xref records
                    // visited earlier in the loop are dropped.
                    briRefCol = record.GetBlockReferenceIds(true, true);
                }

                if (record.IsFromExternalReference)
                {
                    ConnectorUtils.CheckXrefForABC(transMgr, record, briRefCol);
                }

                record.Dispose();
            }

            foreach (ObjectId id2 in briRefCol)
            {
                dbObj = transMgr.GetObject(id2, OpenMode.ForRead);
                // Any id that is not a block reference ends the whole method here, before commit,
                // and the transaction is disposed uncommitted.
                if (!(dbObj is BlockReference))
                    return;

                BlockReference blRef2 = dbObj as BlockReference;                
                ConnectionPointReferenceUtil connRef2 = new ConnectionPointReferenceUtil(blRef2);                
                string uuid2 = connRef2.Guid.ToString();
                // Every reference with the same non-empty Guid as the selected connector is
                // highlighted, including the selected connector itself if it is in the collection.
                if (uuid2.Length > 0 && uuid2 == uuid)
                {
                    if (blRef2.Database == db)
                    {
                        blRef2.Highlight();
                    }
                    else
                    {
                        // set the path                        
                        ObjectId[] path = { instanceId, id2 };
                        FullSubentityPath subPath = new FullSubentityPath(path, new SubentityId());
                        // highlight
                        blRef2.Highlight(subPath, false);
                    }

                    // The attached entity is looked up only when the AttachedTo handle gives a
                    // non-empty string.
                    if (connRef2.AttachedTo.ToString().Length > 0)
                    {
                        Handle hEntity2 = connRef2.AttachedTo;
                        // As above, the handle is resolved in the connector's own database, so
                        // entities attached inside an xref are found there.
                        ObjectId id3 = blRef2.Database.GetObjectId(false, hEntity2, 0);

                        dbObj = transMgr.GetObject(id3, OpenMode.ForRead);                        
                        Entity entity1 = dbObj as Entity;
                        if (entity1.Database == db)
                        {
                            entity1.Highlight();
                        }
                        else
                        {
                            // set the path                            
                            ObjectId[] path = { instanceId, entity1.ObjectId };
                            FullSubentityPath subPath = new FullSubentityPath(path, new SubentityId());
                            // highlight                            
                            dbObj = transMgr.GetObject(instanceId, OpenMode.ForRead);
                            (dbObj as Entity).Highlight(subPath, false);
                        }
                    }
                }
            }

            transaction.Commit();
        }
        catch(Autodesk.AutoCAD.Runtime.Exception exp)
        {
            // The exception text is passed as a format argument to the localized message.
            ed.WriteMessage(LocalResources.IDS_ABC_HIGHLIGHT_EXCEPTION + "\r\n", exp.Message);
            transaction.Abort();
        }
        finally
        {
            transaction.Dispose();
        }
        //Wait until user press Enter after tests of entity highlighting
        string result = ed.GetString("\n" + LocalResources.IDS_ABC_PRESS_ANY_KEY).StringResult;
        // Regen and UpdateScreen run only after the user answers the prompt, so the highlights
        // stay on screen until then.
        ed.Regen();
        ed.UpdateScreen();
    }    
}
