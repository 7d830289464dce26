/*
 * Moves the selected objects between paper space and model space through a layout viewport, so
 * they keep their place and apparent size on the sheet. The constructor does the work in one
 * transaction. It finds the layout's viewports and gathers the selection. It turns off hatch
 * associativity that would be split, then hands the objects to the target space block. Finally it
 * transforms them with the viewport's view-to-paper matrix or its inverse, correcting dimension
 * and leader scales.
 */
using System;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
namespace Autodesk.AutoCAD.LayerTools {
	public class ChSpaceCmd {
		public ChSpaceCmd() {
			try {
				db = Application.DocumentManager.MdiActiveDocument.Database;
				tm = db.TransactionManager;
				ed = Application.DocumentManager.MdiActiveDocument.Editor;
				using (Transaction t = tm.StartTransaction()) {
					BlockTable bt = t.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
					BlockTableRecord ms = t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;
					BlockTableRecord ps = t.GetObject(bt[BlockTableRecord.PaperSpace], OpenMode.ForWrite) as BlockTableRecord;
					Viewport mainVP = null;
					Viewport modelVP = null;
					bool promptForVP = false;
					int nVPOn = 0;
					// Number 1 is the layout's own paper space viewport. Every other viewport that
					// is on becomes mainVP, so without a prompt the last one seen is used. The
					// scan stops once that sheet viewport and two or more others are found,
					// because only then must the user choose.
					foreach (ObjectId id in ps) {
						Viewport vp = t.GetObject(id, OpenMode.ForRead) as Viewport;
						if (vp != null) {
							if (vp.Number == 1)
								modelVP = vp;
							else if (vp.On) {
								mainVP = vp;
								nVPOn++;
							}
							if (mainVP != null && modelVP != null && nVPOn > 1) {
								promptForVP = true;
								break;
							}
						}
					}
					if (mainVP == null) {
						ed.WriteMessage(LocalResources.GetString("CHSPACE_NOVIEWPORTS") + "\n");
						return;
					}
					ObjectIdCollection ids = new ObjectIdCollection();
					PromptSelectionOptions selectOptions = new PromptSelectionOptions();
					selectOptions.RejectObjectsOnLockedLayers = true;
					selectOptions.RejectObjectsFromNonCurrentSpace = true;
					while (ids.Count == 0) {
						PromptSelectionResult selRes = ed.GetSelection(selectOptions);
						if (selRes.Status != PromptStatus.OK)
							return;
						SelectionSet ss = selRes.Value;
						ObjectIdCollection objs = new ObjectIdCollection(ss.GetObjectIds());
						ObjectIdCollection exclObjs = new ObjectIdCollection();
						int nExcl = 0;
						ObjectId[] arrObjs = ss.GetObjectIds();
						foreach (ObjectId id in objs) {
							Entity ent = t.GetObject(id, OpenMode.ForRead) as Entity;
							LayerTableRecord ltr = t.GetObject(ent.LayerId, OpenMode.ForRead) as LayerTableRecord;
							// Viewports are never moved. A viewport with a non-rectangular clip
							// also has its clipping entity taken out of the list, so that boundary
							// stays with its viewport.
							if (ent as Viewport != null) {
								nExcl++;
								if (((Viewport)ent).NonRectClipOn) {
									exclObjs.Add(((Viewport)ent).NonRectClipEntityId);
								}
							}
							else {
								ids.Insert(0, id);
								ObjectIdCollection assocIds = ent.GetPersistentReactorIds();
								// A hatch and its boundary objects end up in different spaces when
								// only one side is selected. So associativity is turned off when
								// the hatch is selected but some boundary is not, or when a
								// boundary is selected but the hatch is not.
								if (assocIds != null) {
									foreach (ObjectId assocId in assocIds) {
										Hatch hatch = t.GetObject(assocId, OpenMode.ForWrite, true, true) as Hatch;
										if (hatch != null && hatch.Associative) {
											if (objs.Contains(assocId)) {
												foreach (ObjectId hatchedObj in hatch.GetAssociatedObjectIds()) {
													if (!objs.Contains(hatchedObj)) {
														hatch.Associative = false;
														break;
													}
												}
											}
											else {
												foreach (ObjectId hatchedObj in hatch.GetAssociatedObjectIds()) {
													if (objs.Contains(hatchedObj)) {
														hatch.Associative = false;
														break;
													}
												}
											}
										}
									}
								}
							}
						}
						foreach (ObjectId id in exclObjs) {
							ids.Remove(id);
						}
						if (nExcl > 0)
							ed.WriteMessage(LocalResources.GetString("CHSPACE_IGNORINGVPORTS") + "\n", nExcl);
					}
					string sourceSpace = "";
					string targetSpace = "";
					double scale = -1;
					Matrix3d xform;
					// A current viewport numbered 1 means the user is in paper space, so objects
					// go to model space. The switch to model space comes before GetViewport so the
					// user can activate a viewport.
					if (((Viewport)t.GetObject(ed.CurrentViewportObjectId, OpenMode.ForRead)).Number == 1) {
						sourceSpace = LocalResources.GetString("CHSPACE_PAPERSPACE");
						targetSpace = LocalResources.GetString("CHSPACE_MODELSPACE");
						ed.SwitchToModelSpace();
						if (promptForVP) {
							mainVP = GetViewport(LocalResources.GetString("CHSPACE_SETTARGETACTIVE"), t);
							if (mainVP == null)
								return;
						}
						ms.AssumeOwnershipOf(ids);
						// Example: a viewport at CustomScale 0.5 shows model space at half size,
						// so objects brought into model space grow by 1/0.5 = 2 through the
						// inverse matrix.
						scale = 1.0/mainVP.CustomScale;
						xform = GetViewToPaperTransform(mainVP).Inverse();
					}
					else {
						sourceSpace = LocalResources.GetString("CHSPACE_MODELSPACE");
						targetSpace = LocalResources.GetString("CHSPACE_PAPERSPACE");
						if (promptForVP) {
							mainVP = GetViewport(LocalResources.GetString("CHSPACE_SETSOURCEACTIVE"), t);
							if (mainVP == null)
								return;
						}
						xform = GetViewToPaperTransform(mainVP);
						ed.SwitchToPaperSpace();
						ps.AssumeOwnershipOf(ids);
						scale = mainVP.CustomScale;
					}
					foreach (ObjectId id in ids) {
						Entity ent = t.GetObject(id, OpenMode.ForWrite) as Entity;
						if (ent != null) {
							ent.TransformBy(xform);
							Dimension dim = ent as Dimension;
							if (dim != null) {
								// Dimscale follows the size change while Dimlfac takes its
								// inverse, so measured values stay the same. With scale 0.5 a
								// 100-unit dimension shrinks, its Dimscale halves and its Dimlfac
								// doubles, so it still reads 100.
								dim.Dimscale *= scale;
								dim.Dimlfac *= 1.0/scale;
							}
							Leader leader = ent as Leader;
							if (leader != null) {
								leader.Dimscale *= scale;
							}
						}
					}
					string strMesg = LocalResources.GetString("CHSPACE_CHANGEDFROM");
					ed.WriteMessage(string.Format(strMesg, ids.Count, sourceSpace, targetSpace) + "\n");
					string strScale = LocalResources.GetString("CHSPACE_OBJECTSWERESCALED");
					ed.WriteMessage(string.Format(strScale, scale) + "\n");
					t.Commit();
				}
			}
			catch (System.Exception e) {
			}
		}
		private Database db;
		private TransactionManager tm;
		private Editor ed;

		/// <summary>
		/// Pressing Enter takes whichever viewport is current at that moment. Each picked point
		/// repeats the prompt, so the user can click into viewports to activate them. Cancelling
		/// returns null, which ends the command.
		/// </summary>
		Viewport GetViewport(string prompt, Transaction t) {
			Viewport vp = null;
			PromptPointOptions options = new PromptPointOptions(prompt);
			options.AllowNone = true;
			PromptPointResult selRes;
			do {
				selRes = ed.GetPoint(options);
				if (selRes.Status == PromptStatus.None)
					return t.GetObject(ed.CurrentViewportObjectId, OpenMode.ForRead) as Viewport;
			} while (selRes.Status == PromptStatus.OK);
			return vp;
		}
		/// <summary>
		/// Maps model coordinates to sheet coordinates in four steps. It expresses points in the
		/// view plane through the target, turns them by the twist angle, and scales them by
		/// CustomScale about the view center. It then shifts that center onto the viewport's center
		/// on the sheet; for example, ViewCenter (10,20) and CenterPoint (100,50) give a shift of
		/// (90,30).
		/// </summary>
		Matrix3d GetViewToPaperTransform(Viewport viewModel) {
			Matrix3d xform = Matrix3d.WorldToPlane(new Plane(viewModel.ViewTarget,
						viewModel.ViewDirection));
			xform = Matrix3d.Rotation(viewModel.TwistAngle, new Vector3d(0, 0, 1),
					new Point3d(0, 0, 0)) * xform;
			Point3d vpCenter = new Point3d(viewModel.ViewCenter.X, viewModel.ViewCenter.Y, 0);
			xform = Matrix3d.Scaling(viewModel.CustomScale, vpCenter) * xform;
			xform = Matrix3d.Displacement(new Vector3d(viewModel.CenterPoint.X - vpCenter.X,
						viewModel.CenterPoint.Y - vpCenter.Y, 0)) * xform;
			return xform;
		}
	}
}
