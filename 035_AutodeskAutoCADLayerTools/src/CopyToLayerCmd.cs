/*
 * Copies selected objects onto a chosen layer in the same space as each original, then lets the
 * user move the copies. The constructor gets the selection and a layer name, from the command line
 * or from DialogCallback. It then copies inside one transaction while LayerLockPicker keeps locked
 * layers writable. IdMap pairs each original with its copy so a move applies to copies alone, and
 * DragCopies previews that move with EntityDragger on a temporary block. Nothing is kept unless
 * the transaction reaches Commit.
 */
using System;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
namespace Autodesk.AutoCAD.LayerTools {
	public class CopyToLayerCmd {
		private Database db;
		private TransactionManager tm;
		private Editor ed;

		/// <summary>
		/// Supplies the layer name for the dialog path. When it is unset or returns null, the
		/// command stops before copying.
		/// </summary>
		public static Func<string> DialogCallback { get; set; }

		/// <summary>
		/// The whole command: select objects, choose the layer (on the command line, or through
		/// DialogCallback), copy the objects onto it in their own space, then optionally move the
		/// copies by a base point and a second point, or by a displacement.
		/// </summary>
		public CopyToLayerCmd(bool bCmdLine) {
			db = Application.DocumentManager.MdiActiveDocument.Database;
			tm = db.TransactionManager;
			ed = Application.DocumentManager.MdiActiveDocument.Editor;
			PromptSelectionOptions selOptions = new PromptSelectionOptions();
			selOptions.MessageForAdding = LocalResources.GetString("IDS_COPYTOLAYER_SELECT");
			selOptions.RejectObjectsFromNonCurrentSpace = true;
			selOptions.RejectPaperspaceViewport = true;
			PromptSelectionResult selRes = ed.GetSelection(selOptions);
			if (selRes.Status != PromptStatus.OK)
				return;
			string layerName = bCmdLine ? GetLayerFromCmdLine() : GetLayerFromDialog();
			if (layerName == null)
				return;
			IdMap copies = new IdMap();
			using (Transaction t = tm.StartTransaction()) {
				LayerTable lt = t.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;
				ObjectId layerId = lt[layerName];
				// Locked layers are unlocked only while the copies are made, and they are relocked
				// on leaving this block inside the same transaction.
				using (new LayerLockPicker(db, t)) {
					foreach (ObjectId id in selRes.Value.GetObjectIds()) {
						Entity ent = t.GetObject(id, OpenMode.ForRead) as Entity;
						if (ent == null || ent is Viewport)
							continue;
						// Each clone goes into its original's owner block, so copies stay in
						// whichever space they came from.
						Entity copy = ent.Clone() as Entity;
						copy.LayerId = layerId;
						BlockTableRecord owner = t.GetObject(ent.OwnerId, OpenMode.ForWrite) as BlockTableRecord;
						copies.Add(id, owner.AppendEntity(copy));
						t.AddNewlyCreatedDBObject(copy, true);
					}
				}
				ed.WriteMessage("\n" + string.Format(LocalResources.GetString("IDS_COPYTOLAYER_RESULT"), copies.Count, layerName) + "\n");
				PromptPointOptions baseOptions = new PromptPointOptions(LocalResources.GetString("IDS_COPYTOLAYER_BASEPOINT"));
				baseOptions.Keywords.Add("Displacement");
				baseOptions.Keywords.Add("eXit");
				// Enter takes the default eXit, which keeps the copies where they are.
				// Displacement skips the base point and makes the next input the move itself.
				baseOptions.Keywords.Default = "eXit";
				baseOptions.AllowNone = true;
				PromptPointResult baseRes = ed.GetPoint(baseOptions);
				bool bDisplacement = baseRes.Status == PromptStatus.Keyword && baseRes.StringResult == "Displacement";
				// Example: base point (10,0,0) and second point (15,5,0) give a move of (5,5,0).
				// With Displacement the base is the origin, so typing (5,5,0) gives the same move.
				if (baseRes.Status == PromptStatus.OK || bDisplacement) {
					Point3d startPt = bDisplacement ? Point3d.Origin : baseRes.Value;
					Vector3d move = DragCopies(t, copies, startPt, bDisplacement);
					// A zero move, from cancelling the drag or from a base point at the origin,
					// leaves the copies untouched.
					if (move.X != 0 || move.Y != 0 || move.Z != 0) {
						Matrix3d xform = Matrix3d.Displacement(move);
						// Only ids with a copy are moved; skipped viewports and non-entities have
						// none.
						foreach (ObjectId id in selRes.Value.GetObjectIds()) {
							if (copies.Contains(id))
								(t.GetObject(copies.Find(id), OpenMode.ForWrite) as Entity).TransformBy(xform);
						}
					}
				}
				else if (baseRes.Status == PromptStatus.Cancel) {
					// Cancel at the base point leaves without Commit, so disposing the transaction
					// discards every copy.
					return;
				}
				t.Commit();
			}
		}

		/// <summary>
		/// Drags a temporary block of the copies with EntityDragger and returns the move: the
		/// second point less the base point, or the displacement typed. Enter at the second point
		/// takes the base point as the displacement.
		/// </summary>
		Vector3d DragCopies(Transaction t, IdMap copies, Point3d startPt, bool bDoDisplacement) {
			// The anonymous block holds second clones of the copies, so a single block reference
			// carries the whole preview. That reference sits at the origin, so its position equals
			// the move vector.
			BlockTable bt = t.GetObject(db.BlockTableId, OpenMode.ForWrite) as BlockTable;
			BlockTableRecord preview = new BlockTableRecord();
			preview.Name = "*U";
			bt.Add(preview);
			t.AddNewlyCreatedDBObject(preview, true);
			foreach (ObjectId copyId in copies.Values) {
				Entity ghost = (t.GetObject(copyId, OpenMode.ForRead) as Entity).Clone() as Entity;
				preview.AppendEntity(ghost);
				t.AddNewlyCreatedDBObject(ghost, true);
			}
			BlockReference blkRef = new BlockReference(Point3d.Origin, preview.ObjectId);
			BlockTableRecord space = t.GetObject(db.CurrentSpaceId, OpenMode.ForWrite) as BlockTableRecord;
			space.AppendEntity(blkRef);
			t.AddNewlyCreatedDBObject(blkRef, true);
			EntityDragger dragger = new EntityDragger(startPt, ref blkRef, bDoDisplacement);
			PromptResult dragRes = ed.Drag(dragger);
			Vector3d move = new Vector3d(0, 0, 0);
			if (dragRes.Status == PromptStatus.OK)
				move = blkRef.Position - Point3d.Origin;
			else if (dragRes.Status == PromptStatus.None && !bDoDisplacement)
				move = startPt - Point3d.Origin;
			// All preview objects are erased before returning, leaving only the real copies in the
			// transaction.
			blkRef.Erase();
			foreach (ObjectId ghostId in preview)
				t.GetObject(ghostId, OpenMode.ForWrite).Erase();
			preview.Erase();
			return move;
		}

		string GetLayerFromDialog()
		{
			if (DialogCallback == null)
			{
				return null;
			}
			return DialogCallback.Invoke();
		}

		string GetLayerFromCmdLine() {
			string newLayerName = null;
			// Prompts until a layer name is found. Enter alone answers layer 0, '=' takes the
			// layer of a picked object, '?' lists the layers and prompts again, and Cancel returns
			// null.
			while (newLayerName == null) {
				PromptStringOptions so = new PromptStringOptions(
						LocalResources.GetString("IDS_COPYTOLAYER_DESTINATION2"));
				so.AllowSpaces = true;
				PromptResult pr = ed.GetString(so);
				if (pr.Status == PromptStatus.OK) {
					if (pr.StringResult == "") {
						return "0";
					}
					else if (pr.StringResult == "=") {
						PromptEntityOptions objOptions = new PromptEntityOptions(
								LocalResources.GetString("IDS_COPYTOLAYER_OBJECTONLAYER"));
						objOptions.AllowObjectOnLockedLayer = true;
						objOptions.AllowNone = true;
						PromptEntityResult objRes = ed.GetEntity(objOptions);
						// This loop runs at most once, acting as an if. Enter at the object prompt
						// instead clears the name and asks for the layer again.
						while (objRes.Status == PromptStatus.OK) {
							using (Transaction t2 = tm.StartTransaction()) {
								newLayerName =
									(t2.GetObject(objRes.ObjectId, OpenMode.ForRead) as Entity)
									.Layer;
							}
							break;
						}
						if (objRes.Status == PromptStatus.None) {
							newLayerName = null;
						}
						else if (objRes.Status != PromptStatus.OK) {
							return null;
						}
					}
					else if (pr.StringResult == "?") {
						LayerToolsUtils.ListLayersToTextScreen();
					}
					else {
						string layerName = pr.StringResult.Trim();
						bool exists = false;
						using (Transaction t = tm.StartTransaction()) {
							LayerTable lt =
								t.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;
							foreach(ObjectId layerId in lt) {
								LayerTableRecord ltr =
									t.GetObject(layerId, OpenMode.ForRead) as LayerTableRecord;
								// Names are matched ignoring case, and the layer's stored spelling
								// is returned.
								if (String.Compare(ltr.Name, layerName, StringComparison.OrdinalIgnoreCase) == 0) {
									newLayerName = ltr.Name;
									exists = true;
									break;
								}
							}
							if (!exists) {
								// A missing layer is built by cloning the current layer's record,
								// so it inherits that layer's properties. The name is set before
								// the create prompt, so an invalid name is reported before the
								// user is asked.
								string clayer =
									Application.GetSystemVariable("CLAYER") as string;
								lt =
									t.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;
								LayerTableRecord ltr =
									t.GetObject(lt[clayer], OpenMode.ForRead) as LayerTableRecord;
								ltr = (ltr.Clone() as LayerTableRecord);
								try {
									ltr.Name = layerName;
								}
								catch (System.Exception e) {
									// Input of only spaces, such as '   ', trims to an empty name
									// and gets its own message. Any other name that throws is
									// reported as containing bad characters.
									if (layerName.Trim().Length == 0) {
										ed.WriteMessage(LocalResources.GetString("ID_SPACES_ONLY") + "\n");
									}
									else {
										ed.WriteMessage(LocalResources.GetString("ID_INVALID_CHARS") + "\n");
									}
									continue;
								}
								string strCreate = string.Format(
									LocalResources.GetString("IDS_COPYTOLAYER_CREATE"), layerName);
								// Answering No leaves newLayerName null, so the uncommitted
								// transaction is discarded and the layer prompt repeats.
								if (string.Compare(ed.GetKeywords(strCreate, new string[] { "Yes", "No" })
										.StringResult, "Yes", StringComparison.Ordinal) == 0) {
									lt.UpgradeOpen();
									lt.Add(ltr);
									t.AddNewlyCreatedDBObject(ltr, true);
									t.Commit();
									newLayerName = layerName;
								}
							}
						}
					}
				}
				else if (pr.Status == PromptStatus.Cancel) {
					return null;
				}
			}
			return newLayerName;
		}
		class EntityDragger : EntityJig {
			BlockReference m_blkRef;
			Point3d m_startPt;
			Point3d m_lastPt;
			bool m_bDoDisplacement;

			public EntityDragger(Point3d startPt, ref BlockReference blkRef, bool bDoDisplacement)
				: base(blkRef) {
				m_startPt = startPt;
				m_lastPt = startPt;
				m_blkRef = blkRef;
				m_bDoDisplacement = bDoDisplacement;
			}
			public Point3d LastPoint { get { return m_lastPt; } }
			/// <summary>
			/// Each sample reads a point rubber-banded from the base point. An accepted point equal
			/// to the last one returns NoChange, so Update is not run again, and Cancel ends the
			/// drag.
			/// </summary>
			protected override SamplerStatus Sampler(JigPrompts prompts)
			{
				JigPromptPointOptions jigOptions = new JigPromptPointOptions();
				jigOptions.UserInputControls = UserInputControls.Accept3dCoordinates | UserInputControls.NullResponseAccepted;
				jigOptions.BasePoint = m_startPt;
				jigOptions.UseBasePoint = true;
				jigOptions.Cursor = CursorType.RubberBand;
				if (m_bDoDisplacement) {
					jigOptions.Message = LocalResources.GetString("IDS_COPYTOLAYER_SPECIFYDISPLACEMENT");
				}
				else {
					jigOptions.Message = LocalResources.GetString("IDS_COPYTOLAYER_SPECIFYSECONDPT");
				}
				PromptPointResult dragRes = prompts.AcquirePoint(jigOptions);
				if (m_lastPt != dragRes.Value) {
					m_lastPt = dragRes.Value;
				}
				else if (dragRes.Status == PromptStatus.OK) {
					return SamplerStatus.NoChange;
				}
				if (dragRes.Status == PromptStatus.Cancel) {
					return SamplerStatus.Cancel;
				}
				return SamplerStatus.OK;
			}
			/// <summary>
			/// Places the block reference at the offset from the base point, not at the cursor,
			/// because the preview block is built at the copies' original positions.
			/// </summary>
			protected override bool Update() {
				Vector3d vec = (m_lastPt - m_startPt);
				m_blkRef.UpgradeOpen();
				m_blkRef.Position = new Point3d(vec.X, vec.Y, vec.Z);
				m_blkRef.DowngradeOpen();
				return true;
			}
		}
		/// <summary>
		/// Unlocks every locked layer when constructed and records which ones it changed, so
		/// Dispose relocks those and no others. Both steps run in the caller's transaction, so it
		/// must be disposed before that transaction ends.
		/// </summary>
		class LayerLockPicker : IDisposable {
			Database m_db;
			Transaction m_t;
			ObjectIdCollection m_arrLayerIds;

			public LayerLockPicker(Database db, Transaction t) {
				m_db = db;
				m_t = t;
				m_arrLayerIds = new ObjectIdCollection();
				LayerTable lt =
					t.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;
				foreach(ObjectId layerId in lt) {
					LayerTableRecord ltr =
						t.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
					if (ltr.IsLocked) {
						m_arrLayerIds.Add(layerId);
						ltr.IsLocked = false;
					}
				}
			}
			void IDisposable.Dispose() {
				foreach (ObjectId layerId in m_arrLayerIds) {
					LayerTableRecord ltr =
						m_t.GetObject(layerId, OpenMode.ForWrite) as LayerTableRecord;
					ltr.IsLocked = true;
				}
			}
		}
		/// <summary>
		/// Keeps two parallel lists, where a key's index in keys is its value's index in values. A
		/// key may be added only once. Find expects a key that Contains reports, because IndexOf
		/// gives -1 for a missing one.
		/// </summary>
		class IdMap {
			ObjectIdCollection keys = new ObjectIdCollection();
			ObjectIdCollection values = new ObjectIdCollection();
			public IdMap() { }
			public void Add(ObjectId key, ObjectId val) {
				if (keys.Contains(key)) {
					throw new System.Exception("Map already contains key");
				}
				keys.Add(key);
				values.Add(val);
			}
			public bool Contains(ObjectId key) {
				return keys.Contains(key);
			}
			public ObjectId Find(ObjectId key) {
				return values[keys.IndexOf(key)];
			}
			public int Count { get { return keys.Count; } }
			public ObjectIdCollection Values { get { return values; } }
		}
	}
}
