/*
 * Explodes an entity or block reference into its parts, appends those parts to the block table
 * record that owned the original, and records the new ids and a success flag. For block references
 * it also turns visible attribute references into text or mtext, discards attribute references and
 * non-constant attribute definitions, and rescales mtext columns, table text and margins, leaders
 * and dimensions. It also copies ByBlock properties and the layer from the reference. Each
 * ExplodeAndAppend call clears the previous results, so read Exploded and ExplodeResultIds before
 * the next call. The original entity is left in place by this code.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout
{
	internal sealed class SmartExploder
	{
		/// <summary>
		/// Set to true only when a call reaches the end of its append loop; reset to false at the
		/// start of each call that passes the guard checks.
		/// </summary>
		private bool _exploded;
		/// <summary>
		/// Ids of the entities appended by the latest call; the same collection instance is reused
		/// and cleared, so callers holding it see it change.
		/// </summary>
		private ObjectIdCollection _explodeResultIds;

		internal SmartExploder()
		{
			_exploded = false;
			_explodeResultIds = new ObjectIdCollection();
		}

		/// <summary>
		/// Rejects only entities whose runtime class name is RText or AcDbArcAlignedText; every
		/// other class, block references included, is reported as explodable.
		/// </summary>
		internal bool CanExplode(Entity ent)
		{
			RXClass entClass = ent.GetRXClass();

			if (entClass.Name == "RText" || entClass.Name == "AcDbArcAlignedText")
			{
				return false;
			}

			return true;
		}

		/// <summary>
		/// Explodes a non-block entity; a true block reference is returned from without any change,
		/// because its attributes and scaling need the BlockReference overload.
		/// </summary>
		internal void ExplodeAndAppend(Entity origEnt)
		{
			if (origEnt == null)
			{
				throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullEntityPointer);
			}

			if (!DebugUtil.Verify(!DatabaseUtilities.IsTrueBlockReference(origEnt)))
			{
				return;
			}

			// Results are cleared only after the guard checks, so the throw and the early return
			// above leave the previous call's ids and flag untouched.
			if (_explodeResultIds.Count > 0)
			{
				_explodeResultIds.Clear();
			}

			_exploded = false;

			// Nothing is committed unless the loop completes, so every early return below disposes
			// the transaction uncommitted and the database is left unchanged.
			using (Transaction trans = origEnt.Database.TransactionManager.StartTransaction())
			{
				using (DBObjectCollection explodeResults = new DBObjectCollection())
				{
					bool continueExplode = true;

					try
					{
						// Explode fills explodeResults with new entities that are not yet in any
						// database; the three caught error statuses end the call quietly with
						// Exploded still false, and any other status propagates.
						origEnt.Explode(explodeResults);
					}
					catch (Autodesk.AutoCAD.Runtime.Exception e)
					{
						if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidBlockName)//block reference obj in Xref
						{
							continueExplode = false;
						}
						else if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable)
						{
							continueExplode = false;
						}
						else if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
						{
							continueExplode = false;
						}
						else
						{
							throw e;
						}
					}

					// An entity that explodes into nothing is handled like one that cannot be
					// exploded.
					if (!continueExplode || explodeResults.Count < 1)//Can't explode
					{
						return;
					}

					// The parts go into the owner of the original, for example model space or a
					// layout's paper space, opened for write so entities can be appended.
					BlockTableRecord curSpace = trans.GetObject(origEnt.OwnerId, OpenMode.ForWrite) as BlockTableRecord;

					if (!DebugUtil.Verify(curSpace != null))//curSpace must not be null
					{
						return;
					}

					foreach (Entity ent in explodeResults)
					{
						ObjectId returnedId = curSpace.AppendEntity(ent);

						if (!returnedId.IsValid)
						{
							// An invalid id aborts the whole call; ids already added to the list
							// stay there, but the transaction is never committed.
							throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.OpenFile);
						}

						// Must follow AppendEntity so the transaction takes ownership of the new
						// object and commits it with the append.
						trans.AddNewlyCreatedDBObject(ent, true);
						_explodeResultIds.Add(returnedId);
					}

					_exploded = true;
				}

				trans.Commit();
			}
		}

		/// <summary>
		/// customScale is read only for leaders, and only when applyScaleToLeaders is true and
		/// customScale is nonzero; layerInherit and byBlockInherit are forwarded to
		/// InheritParentRefProperties for every appended part.
		/// </summary>
		internal void ExplodeAndAppend(BlockReference origBlockRef, double customScale, bool layerInherit, bool byBlockInherit, bool convertAttDefs, bool applyScaleToLeaders)
		{
			if (origBlockRef == null)
			{
				throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullEntityPointer);
			}

			Database origDb = origBlockRef.Database;

			if (origDb == null)
			{
				// A reference that is not database-resident has no transaction manager to work
				// with.
				throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.FilerError);
			}

			if (_explodeResultIds.Count > 0)
			{
				_explodeResultIds.Clear();
			}

			_exploded = false;

			using (Transaction trans = origDb.TransactionManager.StartTransaction())
			{
				// The block definition is used only to learn whether it defines attributes.
				BlockTableRecord btr = trans.GetObject(origBlockRef.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;

				if (!DebugUtil.Verify(btr != null))//btr must not be null
				{
					return;
				}

				using (DBObjectCollection explodeResults = new DBObjectCollection())
				{
					bool continueExplode = true;

					try
					{
						origBlockRef.Explode(explodeResults);
					}
					catch (Autodesk.AutoCAD.Runtime.Exception e)
					{
						//Bug: When Leader is the only object in block, the AutoCAD explode will return error info.
						if (e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidBlockName || e.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable)//block reference obj in Xref
						{
							continueExplode = false;
						}
						else
						{
							throw e;
						}
					}

					if (!continueExplode || explodeResults.Count < 1)//Can't explode
					{
						return;
					}

					//In this case, the block reference may contain attributes that should be converted to texts.
					if (btr.HasAttributeDefinitions)
					{
						// Visible attributes are added to explodeResults as new DBText or MText,
						// so the loop below appends them like any other part.
						CreateTextFromAttributeReferences(origBlockRef, explodeResults);
					}

					BlockTableRecord curSpace = trans.GetObject(origBlockRef.OwnerId, OpenMode.ForWrite) as BlockTableRecord;

					if (!DebugUtil.Verify(curSpace != null))//curSpace must not be null
					{
						return;
					}

					foreach (Entity ent in explodeResults)
					{
						// Attribute references are disposed, not appended; their text already
						// appears through the objects created above.
						if (ent is AttributeReference)
						{
							ent.Dispose();
							continue;
						}

						if (ent is AttributeDefinition)
						{
							AttributeDefinition attDeflay = ent as AttributeDefinition;

							// Constant attribute definitions are kept and appended; variable ones
							// are disposed.
							if (attDeflay != null && !attDeflay.Constant)
							{
								ent.Dispose();
								continue;
							}
						}

						#region transform mtext entity

						if (ent is MText)
						{
							// Scale comes from the reference's block transform; for a reference
							// inserted at scale 2 the mtext column sizes are doubled.
							double scale = origBlockRef.BlockTransform.GetScale();
							MText mtext = ent as MText;
							if (mtext != null)
							{
								TransformMTextEnt(mtext, scale);
							}
						}
						#endregion transform mtext entity

						#region transform table text
						if (ent is Table table)
						{
                            double scale = origBlockRef.BlockTransform.GetScale();
                            // Table text heights and cell margins are rescaled by the same block
                            // transform scale.
                            AdjustTableTextHeight(table, trans, scale);
                        }
						#endregion

						ObjectId returnedId = curSpace.AppendEntity(ent);

						if (!returnedId.IsValid)
						{
							throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.OpenFile);
						}

						trans.AddNewlyCreatedDBObject(ent, true);
						_explodeResultIds.Add(returnedId);

						if (ent is Leader)
						{
							Leader leader = ent as Leader;
							// Uses the absolute value, so Dimscale 1 with customScale -2 becomes
							// 2; a zero customScale is skipped so Dimscale never drops to 0.
							if (leader != null && applyScaleToLeaders && customScale != 0)
							{
								leader.Dimscale = leader.Dimscale * System.Math.Abs(customScale);
							}
						}

						if (ent is Dimension)//this maybe should not confine to dimension
						{
							Dimension dimension = ent as Dimension;
							if (dimension != null)
							{
								double scale = origBlockRef.BlockTransform.GetScale();
								// With block scale 2, Dimscale 1 becomes 2 and Dimlfac 1 becomes
								// 0.5, so the dimension text keeps the measurement of the unscaled
								// geometry while annotation sizes grow; RecomputeDimensionBlock
								// regenerates the graphics.
								dimension.Dimscale = dimension.Dimscale * scale;
								dimension.Dimlfac = dimension.Dimlfac / scale;
								dimension.RecomputeDimensionBlock(true);
							}
						}

						// Runs after AppendEntity because it reads explodedEnt.Database for
						// ByBlockLinetype and LayerZero, which requires the entity to be in the
						// database.
						InheritParentRefProperties(trans, origBlockRef, ent, layerInherit, byBlockInherit);
					}

					_exploded = true;
				}

				trans.Commit();
			}
		}

		#region text scaling helpers
		/// <summary>
		/// Only column layout is scaled: gutter and column width for any column type, and
		/// per-column heights only for dynamic columns with manual height. For example, width 10 at
		/// scale 2 becomes 20; non-column mtext and null are left alone.
		/// </summary>
		internal static void TransformMTextEnt(MText clonedMtext, double scale)
		{
			if (clonedMtext == null)
			{
				return;
			}

			#region If it's Column MText, scale Gutter and Width.
			// Note: Column dimension to scale: ColumnGutterWidth, ColumnWidth, ColumnHeights

			if (ColumnType.NoColumns != clonedMtext.ColumnType)
			{
				// scale column dynamic properties
				clonedMtext.ColumnGutterWidth *= scale;
				clonedMtext.ColumnWidth *= scale;

				if (clonedMtext.ColumnType == ColumnType.DynamicColumns &&
					!clonedMtext.ColumnAutoHeight)
				{
					int nColumns = clonedMtext.ColumnCount;
					for (int ii = 0; ii < nColumns; ii++)
					{
						double _height = clonedMtext.GetColumnHeight(ii);
						clonedMtext.SetColumnHeight(ii, _height * scale);
					}
				}
			}
			#endregion If it's Column MText, scale Gutter and Width.
		}

		/// <summary>
		/// Visits every cell and multiplies the height of each value content by scale, unless the
		/// height already equals the base height or the scaled height within a small tolerance. The
		/// base height is the text style's fixed size when that is above 0.000005, otherwise the
		/// table style's height for the cell style. Example: base 0.18 and scale 2 leave contents
		/// of 0.18 or 0.36 alone, while 0.25 becomes 0.5.
		/// </summary>
		private void AdjustTableTextHeight(Table table, Transaction trans, double scale)
		{
			int rows = table.Rows.Count;
			int cols = table.Columns.Count;
			var tableStyle = trans.GetObject(table.TableStyle, OpenMode.ForRead, false, true) as TableStyle;
			for (int row = 0; row < rows; ++row)
			{
				for (int col = 0; col < cols; ++col)
				{
					var cell = table.Cells[row, col];
					double textHeight = tableStyle.TextHeight(cell.Style);
					var textStyle = trans.GetObject(cell.TextStyleId.Value, OpenMode.ForRead, false, true) as TextStyleTableRecord;
					CellContentsCollection contents = cell.Contents;

					for (int i = 0, n = contents.Count; i < n; ++i)
					{
						if (contents[i].ContentTypes == CellContentTypes.Value)
						{
							if (tableStyle == null || textStyle == null)
							{
								// A missing style stops processing of that cell's remaining
								// contents, but its margins are still scaled below.
								break;
							}

							double contentTextHeight = contents[i].TextHeight;
							// Tolerance grows with height: 0.0000125 for a height of 2.5, and
							// never below 0.000005 for heights of 1 or less.
							double precision = 0.000005 * (contentTextHeight > 1.0 ? contentTextHeight : 1.0);
							if (textStyle.TextSize > 0.000005)
							{
								if (System.Math.Abs(contentTextHeight - textStyle.TextSize) <= precision)
								{
									continue;
								}

								if (System.Math.Abs(contentTextHeight - (textStyle.TextSize * scale)) <= precision)
								{
									continue;
								}
							}
							else
							{
								if (System.Math.Abs(contentTextHeight - textHeight) <= precision)
								{
									continue;
								}
								else if (System.Math.Abs(contentTextHeight - (textHeight * scale)) <= precision)
								{
									continue;
								}
							}

							contents[i].TextHeight = contentTextHeight * scale;
						}
					}
					// Runs for every cell, including cells with no value contents.
					SetTableMargins(table, row, col, scale);
					SetTableBlockScales(table, row, col, scale);
				}
			}
		}

		/// <summary>
		/// Scales only the margins on the sides the content is aligned against: Top scales top,
		/// Bottom scales bottom, and Middle scales both; Left scales left, Right scales right, and
		/// Center scales both. A cell with no alignment value keeps its margins.
		/// </summary>
		private void SetTableMargins(Table table, int rowIndex, int columnIndex, double scale)
		{
			var cell = table.Cells[rowIndex, columnIndex];
			var borders = cell.Borders;
			var cellAlignment = cell.Alignment;

			if(cellAlignment != null)
			{
				switch (cellAlignment.Value)
				{
					case CellAlignment.TopLeft:
						borders.Top.Margin *= scale;
						borders.Left.Margin *= scale;
						break;
					case CellAlignment.TopRight:
						borders.Top.Margin *= scale;
						borders.Right.Margin *= scale;
						break;
					case CellAlignment.TopCenter:
						borders.Top.Margin *= scale;
						borders.Left.Margin *= scale;
						borders.Right.Margin *= scale;
						break;
					case CellAlignment.MiddleLeft:
						borders.Top.Margin *= scale;
						borders.Left.Margin *= scale;
						borders.Bottom.Margin *= scale;
						break;
					case CellAlignment.MiddleCenter:
						borders.Top.Margin *= scale;
						borders.Left.Margin *= scale;
						borders.Right.Margin *= scale;
						borders.Bottom.Margin *= scale;
						break;
					case CellAlignment.MiddleRight:
						borders.Top.Margin *= scale;
						borders.Right.Margin *= scale;
						borders.Bottom.Margin *= scale;
						break;
					case CellAlignment.BottomLeft:
						borders.Left.Margin *= scale;
						borders.Bottom.Margin *= scale;
						break;
					case CellAlignment.BottomRight:
						borders.Bottom.Margin *= scale;
						borders.Right.Margin *= scale;
						break;
					case CellAlignment.BottomCenter:
						borders.Bottom.Margin *= scale;
						borders.Left.Margin *= scale; 
						borders.Right.Margin *= scale; 
						break;
				}
			}
		}

		private void SetTableBlockScales(Table table, int rowIndex, int columnIndex, double scale)
		{
		}
		#endregion text scaling helpers

		//Create text entities according to the visible attribute references of block reference.
		private void CreateTextFromAttributeReferences(BlockReference origBlockRef, DBObjectCollection explodeResults)
		{
			Database db = origBlockRef.Database;

			// This inner transaction only opens attribute references for read; the text objects
			// built here are not database-resident and are added by the caller's transaction.
			using (Transaction trans = db.TransactionManager.StartTransaction())
			{
				AttributeCollection col = origBlockRef.AttributeCollection;

				foreach (ObjectId attRefId in col)
				{
					AttributeReference attRefObj = trans.GetObject(attRefId, OpenMode.ForRead) as AttributeReference;

					// Skips attributes flagged invisible and those whose annotative visibility is
					// NotVisible, so only what the reference shows becomes text.
					if (attRefObj.Invisible || 
						AnnotativeObjectVisibility.VisibilityStateInTileMode(attRefObj) == AnnoObjectVisibilityState.NotVisible)
					{
						continue;
					}

					if (attRefObj.IsMTextAttribute)//mtext attribute
					{
						MText mtext = new MText();

						// MTextAttribute supplies the attribute's multiline content; the text
						// style and general properties are then taken from the reference.
						mtext = attRefObj.MTextAttribute;
						mtext.TextStyleId = attRefObj.TextStyleId;
						mtext.SetPropertiesFrom(attRefObj);//for color, layer, etc.

						explodeResults.Add(mtext);
					}
					else//text attribute
					{
						DBText dbText = new DBText();

						// Geometry and formatting are copied field by field so the single-line
						// text sits where the attribute was drawn.
						dbText.TextString = attRefObj.TextString;
						dbText.Normal = attRefObj.Normal;
						dbText.Position = attRefObj.Position;
						dbText.Height = attRefObj.Height;
						dbText.HorizontalMode = attRefObj.HorizontalMode;
						dbText.VerticalMode = attRefObj.VerticalMode;
						dbText.Rotation = attRefObj.Rotation;
						dbText.Oblique = attRefObj.Oblique;
						dbText.TextStyleId = attRefObj.TextStyleId;
						dbText.WidthFactor = attRefObj.WidthFactor;
						dbText.IsMirroredInX = attRefObj.IsMirroredInX;
						dbText.IsMirroredInY = attRefObj.IsMirroredInY;
						dbText.SetPropertiesFrom(attRefObj);//for color, layer, etc.

						explodeResults.Add(dbText);
					}
				}
			}
		}

		/// <summary>
		/// Resolves ByBlock color, lineweight, linetype and plot style on a part from the
		/// reference. When the part's layer differs from the reference's and the reference is
		/// ByLayer, the reference layer's value is copied instead, since a ByLayer setting on the
		/// part would resolve against the part's own layer. Example: a reference on a red layer A
		/// with ByLayer color gives a ByBlock part on layer 0 the color red.
		/// </summary>
		private void InheritParentRefProperties(Transaction trans, BlockReference origBlockRef, Entity explodedEnt, bool layerInherit, bool byBlockInherit)
		{
			if (byBlockInherit)
			{
				bool origBlockRefLayerChanged = origBlockRef.LayerId != explodedEnt.LayerId;//layer changed

				LayerTableRecord origBlockRefLtr = trans.GetObject(origBlockRef.LayerId, OpenMode.ForRead) as LayerTableRecord;

				if (explodedEnt.Color.IsByBlock)
				{
					if (origBlockRefLayerChanged && origBlockRef.Color.IsByLayer)
					{
						explodedEnt.Color = origBlockRefLtr.Color;
					}
					else
					{
						explodedEnt.Color = origBlockRef.Color;
					}
				}

				if (explodedEnt.LineWeight == LineWeight.ByBlock)
				{
					if (origBlockRefLayerChanged && origBlockRef.LineWeight == LineWeight.ByLayer)
					{
						explodedEnt.LineWeight = origBlockRefLtr.LineWeight;
					}
					else
					{
						explodedEnt.LineWeight = origBlockRef.LineWeight;
					}
				}

				if (explodedEnt.LinetypeId == explodedEnt.Database.ByBlockLinetype)
				{
					if (origBlockRefLayerChanged && origBlockRef.LinetypeId == origBlockRef.Database.ByLayerLinetype)
					{
						explodedEnt.LinetypeId = origBlockRefLtr.LinetypeObjectId;
					}
					else
					{
						explodedEnt.LinetypeId = origBlockRef.LinetypeId;
					}

					// Linetype scales compound only for ByBlock-linetype parts: part 2 inside a
					// reference at 0.5 gives 1.
					explodedEnt.LinetypeScale *= origBlockRef.LinetypeScale;
				}

				// Plot style names are resolved only when the database's PlotStyleMode is false.
				if (!explodedEnt.Database.PlotStyleMode)//for release 15: col cfg
				{
					if (explodedEnt.PlotStyleNameId.Type == PlotStyleNameType.PlotStyleNameByBlock)
					{
						if (origBlockRefLayerChanged)
						{
							if (origBlockRef.PlotStyleNameId.Type == PlotStyleNameType.PlotStyleNameByLayer)
							{
								// A ByLayer plot style on the reference becomes an explicit id
								// taken from the reference layer.
								explodedEnt.PlotStyleNameId = new PlotStyleDescriptor(origBlockRefLtr.PlotStyleNameId, PlotStyleNameType.PlotStyleNameById);
							}
							else
							{
								explodedEnt.PlotStyleNameId = origBlockRef.PlotStyleNameId;
							}
						}
						else
						{
							explodedEnt.PlotStyleNameId = origBlockRef.PlotStyleNameId;
						}
					}
				}
			}

			if (layerInherit)
			{
				// Only parts on layer 0 move to the reference's layer; this runs after the ByBlock
				// checks, which compared the part's original layer.
				if (explodedEnt.LayerId == explodedEnt.Database.LayerZero)
				{
					explodedEnt.LayerId = origBlockRef.LayerId;
				}
			}
		}

		/// <summary>
		/// True once the latest call appended its parts and completed; false after a failed or
		/// empty explode.
		/// </summary>
		internal bool Exploded
		{
			get { return _exploded; }
		}

		/// <summary>
		/// Ids appended by the latest call, in append order.
		/// </summary>
		internal ObjectIdCollection ExplodeResultIds
		{
			get { return _explodeResultIds; }
		}
	}
}
