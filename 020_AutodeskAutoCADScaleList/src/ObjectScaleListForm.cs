/*
 * Shows a modal dialog for viewing, adding and removing annotation scales on the annotative
 * objects and block attributes of an AutoCAD selection set. The constructor scans the selection
 * once in a read-only transaction. It fills allScales with every scale found and commonScales with
 * the scales shared across the selection, then shows allScales in the list. While the dialog is
 * open, Add and Delete change only the two tables, the list box and the pending addScales and
 * deleteScales lists. Clicking OK writes the pending additions and then the pending deletions to
 * the drawing, using one transaction per scale name. The caller reads bInvokeDialog to learn
 * whether the scan found anything to show.
 */
namespace Autodesk.AutoCAD.ScaleList
{
	using Autodesk.AutoCAD;
	using Autodesk.AutoCAD.ApplicationServices;
	using Autodesk.AutoCAD.Colors;
	using Autodesk.AutoCAD.DatabaseServices;
	using Autodesk.AutoCAD.EditorInput;
	using Autodesk.AutoCAD.Internal;
	using Autodesk.AutoCAD.Internal.Forms;
	using Autodesk.AutoCAD.Runtime;
	using Autodesk.Windows.Forms;
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;

	/// <summary>
	/// Summary description for ObjectScaleListForm.
	/// </summary>
	public class ObjectScaleListForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Helper class to hold scale data
		/// </summary>
		public class ScaleData
		{
			/// <summary>
			/// Public constructor for scale data.
			/// Params: paper and drawing units
			/// </summary>
			/// <param name="pUnits"></param>
			/// <param name="dUnits"></param>
			public ScaleData(double pUnits, double dUnits)
			{
				// The values are copied from an AnnotationScale's PaperUnits and DrawingUnits, and
				// the list box handler shows them as paper units = drawing units.
				paperUnits = pUnits;
				drawingUnits = dUnits;
			}
			/// <summary>
			/// Paper Units
			/// </summary>
			public double paperUnits;
			/// <summary>
			/// Drawing Units
			/// </summary>
			public double drawingUnits;
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.GroupBox ObjectScaleListGroupBox;
		private System.Windows.Forms.Button DeleteScaleButton;
		private System.Windows.Forms.Button AddScaleButton;
		/// <summary>
		/// This list allows multi-extended selection, and its items are scale names that also serve
		/// as keys in allScales and commonScales.
		/// </summary>
		private System.Windows.Forms.ListBox ObjectScalesListBox;
		private System.Windows.Forms.RadioButton ShowCommonScalesRadioButton;
		private System.Windows.Forms.RadioButton ShowAllScalesRadioButton;
		private System.Windows.Forms.TextBox ObjectScaleDescTextBox;
		private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider;
		private System.Windows.Forms.Button OK;
		private System.Windows.Forms.Button Cancel;
		private System.Windows.Forms.Button Help;
		/// <summary>
		/// The constructor reads the objects of this selection, and OK writes to the same selection
		/// later, so both passes walk the same objects.
		/// </summary>
		private SelectionSet ss;

		/// <summary>
		/// Maps each scale name to its ScaleData for every scale found on any scanned item, plus
		/// scales added in the dialog; deleted names are removed from it.
		/// </summary>
		private Hashtable allScales = new Hashtable();
		/// <summary>
		/// Maps each scale name to its ScaleData for the scales left after the per-object trimming
		/// in CreateScaleListArrays; added scales join it and deleted scales leave it.
		/// </summary>
		private Hashtable commonScales = new Hashtable();
		/// <summary>
		/// Holds names to apply on OK. Adding a name removes it from deleteScales, but deleting a
		/// name does not remove it from addScales.
		/// </summary>
		private List<string> addScales = new List<string>();
		private List<string> deleteScales = new List<string>();
		private ScaleListForm.ListBoxToolTip toolTip;
		/// <summary>
		/// Starts as true; the constructor overwrites it with the result of CreateScaleListArrays
		/// when the selection is not empty.
		/// </summary>
		public bool bInvokeDialog = true;
		/// <summary>
		/// Holds the localized text shown in the description box when more than one scale is
		/// selected.
		/// </summary>
		private string varies;
		/// <summary>
		/// Holds localized unit words: index 0 is paper singular, 1 is paper plural, 2 is drawing
		/// singular and 3 is drawing plural. The array is static, so every new form overwrites the
		/// same entries, and only indices 0 to 3 are assigned.
		/// </summary>
		static private string[] statusLabels = new string[6];

		#region HelpIDs

		/// <summary>
		/// These context help IDs are each registered with helpProvider against one control in the
		/// constructor.
		/// </summary>
		private const string ANNOOBJSCALE_HIDC_DELETE_SCALE_BTN = "ANNOOBJSCALE_HIDC_DELETE_BTN";
		private const string ANNOOBJSCALE_HIDC_ADD_SCALE_BTN = "ANNOOBJSCALE_HIDC_ADD_BTN";
		private const string ANNOOBJSCALE_HIDC_OBJECT_SCALE_LISTBOX = "ANNOOBJSCALE_HIDC_OBJECT_SCALE_LISTBOX";
		private const string ANNOOBJSCALE_HIDC_SHOW_COM_RDBTN = "ANNOOBJSCALE_HIDC_SHOW_COM_RDBTN";
		private const string ANNOOBJSCALE_HIDC_SHOW_ALL_RDBTN = "ANNOOBJSCALE_HIDC_SHOW_ALL_RDBTN";
		private const string ANNOOBJSCALE_HIDC_CANCEL_BTN = "ANNOOBJSCALE_HIDC_CANCEL_BTN";
		private const string ANNOOBJSCALE_HIDC_HELP_BTN = "ANNOOBJSCALE_HIDC_HELP_BTN";
		private const string ANNOOBJSCALE_HIDC_OK_BTN = "ANNOOBJSCALE_HIDC_OK_BTN";

		#endregion

		/// <summary>
		/// Disposes the designer components before the base form disposes its controls.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Runs the base DPI scaling first, then passes the same factor on to OnScaleControl.
		/// </summary>
		protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
		{
			base.ScaleControl(factor, specified);
			this.OnScaleControl(factor);
		}

		/// <summary>
		/// Creates the controls and wires their events, taking text, sizes and positions from the
		/// form's resources through ApplyResources. Because OK and Cancel are the accept and cancel
		/// buttons with matching DialogResults, Enter and Esc close the dialog with those results.
		/// </summary>
		private void InitializeComponent()
		{
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ObjectScaleListForm));
			this.ObjectScaleListGroupBox = new System.Windows.Forms.GroupBox();
			this.ShowCommonScalesRadioButton = new System.Windows.Forms.RadioButton();
			this.ShowAllScalesRadioButton = new System.Windows.Forms.RadioButton();
			this.ObjectScaleDescTextBox = new System.Windows.Forms.TextBox();
			this.DeleteScaleButton = new System.Windows.Forms.Button();
			this.AddScaleButton = new System.Windows.Forms.Button();
			this.ObjectScalesListBox = new System.Windows.Forms.ListBox();
			this.OK = new System.Windows.Forms.Button();
			this.Cancel = new System.Windows.Forms.Button();
			this.Help = new System.Windows.Forms.Button();
			this.ObjectScaleListGroupBox.SuspendLayout();
			this.SuspendLayout();
			// 
			// ObjectScaleListGroupBox
			// 
			this.ObjectScaleListGroupBox.Controls.Add(this.ShowCommonScalesRadioButton);
			this.ObjectScaleListGroupBox.Controls.Add(this.ShowAllScalesRadioButton);
			this.ObjectScaleListGroupBox.Controls.Add(this.ObjectScaleDescTextBox);
			this.ObjectScaleListGroupBox.Controls.Add(this.DeleteScaleButton);
			this.ObjectScaleListGroupBox.Controls.Add(this.AddScaleButton);
			this.ObjectScaleListGroupBox.Controls.Add(this.ObjectScalesListBox);
			resources.ApplyResources(this.ObjectScaleListGroupBox, "ObjectScaleListGroupBox");
			this.ObjectScaleListGroupBox.Name = "ObjectScaleListGroupBox";
			this.ObjectScaleListGroupBox.TabStop = false;
			// 
			// ShowCommonScalesRadioButton
			// 
			resources.ApplyResources(this.ShowCommonScalesRadioButton, "ShowCommonScalesRadioButton");
			this.ShowCommonScalesRadioButton.Name = "ShowCommonScalesRadioButton";
			this.ShowCommonScalesRadioButton.TabStop = true;
			this.ShowCommonScalesRadioButton.UseVisualStyleBackColor = true;
			this.ShowCommonScalesRadioButton.CheckedChanged += new System.EventHandler(this.ShowCommonScalesRadioButton_CheckedChanged);
			// 
			// ShowAllScalesRadioButton
			// 
			this.ShowAllScalesRadioButton.AccessibleRole = AccessibleRole.SplitButton;
			resources.ApplyResources(this.ShowAllScalesRadioButton, "ShowAllScalesRadioButton");
			this.ShowAllScalesRadioButton.Name = "ShowAllScalesRadioButton";
			this.ShowAllScalesRadioButton.TabStop = true;
			this.ShowAllScalesRadioButton.UseVisualStyleBackColor = true;
			this.ShowAllScalesRadioButton.CheckedChanged += new System.EventHandler(this.ShowAllScalesRadioButton_CheckedChanged);
			// 
			// ObjectScaleDescTextBox
			// 
			this.ObjectScaleDescTextBox.BorderStyle = BorderStyle.None;
			resources.ApplyResources(this.ObjectScaleDescTextBox, "ObjectScaleDescTextBox");
			this.ObjectScaleDescTextBox.Name = "ObjectScaleDescTextBox";
			this.ObjectScaleDescTextBox.ReadOnly = true;
			// 
			// DeleteScaleButton
			// 
			resources.ApplyResources(this.DeleteScaleButton, "DeleteScaleButton");
			this.DeleteScaleButton.Name = "DeleteScaleButton";
			this.DeleteScaleButton.UseVisualStyleBackColor = true;
			this.DeleteScaleButton.Click += new System.EventHandler(this.DeleteScaleButton_Click);
			// 
			// AddScaleButton
			// 
			resources.ApplyResources(this.AddScaleButton, "AddScaleButton");
			this.AddScaleButton.Name = "AddScaleButton";
			this.AddScaleButton.UseVisualStyleBackColor = true;
			this.AddScaleButton.Click += new System.EventHandler(this.AddScaleButton_Click);
			// 
			// ObjectScalesListBox
			// 
			this.ObjectScalesListBox.AccessibleRole = AccessibleRole.None;
			this.ObjectScalesListBox.FormattingEnabled = true;
			resources.ApplyResources(this.ObjectScalesListBox, "ObjectScalesListBox");
			this.ObjectScalesListBox.Name = "ObjectScalesListBox";
			this.ObjectScalesListBox.SelectionMode = SelectionMode.MultiExtended;
			this.ObjectScalesListBox.SelectedIndexChanged += new System.EventHandler(this.ObjectScaleListBox_SelectedIndexChanged);
			// 
			// OK
			// 
			this.OK.DialogResult = DialogResult.OK;
			resources.ApplyResources(this.OK, "OK");
			this.OK.Name = "OK";
			this.OK.UseVisualStyleBackColor = true;
			this.OK.Click += new System.EventHandler(this.OkButton_Click);
			// 
			// Cancel
			// 
			this.Cancel.DialogResult = DialogResult.Cancel;
			resources.ApplyResources(this.Cancel, "Cancel");
			this.Cancel.Name = "Cancel";
			this.Cancel.UseVisualStyleBackColor = true;
			this.Cancel.Click += new System.EventHandler(this.cancelButton_Click);
			// 
			// Help
			// 
			resources.ApplyResources(this.Help, "Help");
			this.Help.Name = "Help";
			this.Help.UseVisualStyleBackColor = true;
			this.Help.Click += new System.EventHandler(this.helpButton_Click);
			// 
			// ObjectScaleListForm
			// 
			this.AcceptButton = this.OK;
			this.CancelButton = this.Cancel;
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.Help);
			this.Controls.Add(this.Cancel);
			this.Controls.Add(this.OK);
			this.Controls.Add(this.ObjectScaleListGroupBox);
			this.FormBorderStyle = FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ObjectScaleListForm";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = SizeGripStyle.Hide;
			this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);
			this.Load += new System.EventHandler(this.ObjectScaleList_Load);
			this.ObjectScaleListGroupBox.ResumeLayout(false);
			this.ObjectScaleListGroupBox.PerformLayout();
			this.ResumeLayout(false);
		}

		// Methods

		/// <summary>
		/// Public Constructor
		/// </summary>
		/// <param name="selectionSet"></param>
		public ObjectScaleListForm(SelectionSet selectionSet)
		{
			// With an empty selection the constructor returns at once, so the scan, the controls,
			// the help setup and the labels below are all skipped.
			ss = selectionSet;
			if (ss.Count == 0)
				return;

			// The tables must be filled before the All radio button is checked further down,
			// because its CheckedChanged handler builds the list from allScales.
			bInvokeDialog = CreateScaleListArrays();
			InitializeComponent();

			// Registers a help topic for the dialog and a help ID for each control, which
			// helpButton_Click later opens through InvokeHelp.
			helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
			helpProvider.HelpTopic = "AnnotativeObjectScaleDialog";
			helpProvider.Add(DeleteScaleButton, ANNOOBJSCALE_HIDC_DELETE_SCALE_BTN);
			helpProvider.Add(AddScaleButton, ANNOOBJSCALE_HIDC_ADD_SCALE_BTN);
			helpProvider.Add(ObjectScalesListBox, ANNOOBJSCALE_HIDC_OBJECT_SCALE_LISTBOX);
			helpProvider.Add(ShowCommonScalesRadioButton, ANNOOBJSCALE_HIDC_SHOW_COM_RDBTN);
			helpProvider.Add(ShowAllScalesRadioButton, ANNOOBJSCALE_HIDC_SHOW_ALL_RDBTN);
			helpProvider.Add(OK, ANNOOBJSCALE_HIDC_OK_BTN);
			helpProvider.Add(Cancel, ANNOOBJSCALE_HIDC_CANCEL_BTN);
			helpProvider.Add(Help, ANNOOBJSCALE_HIDC_HELP_BTN);

			// These labels are loaded on every construction and are read only by the list box
			// selection handler.
			statusLabels[0] = ScaleListStrings.GetString("$this.statusPaperSingle");
			statusLabels[1] = ScaleListStrings.GetString("$this.statusPaperPlural");
			statusLabels[2] = ScaleListStrings.GetString("$this.statusDrawingSingle");
			statusLabels[3] = ScaleListStrings.GetString("$this.statusDrawingPlural");
			varies = ScaleListStrings.GetString("$this.statusVaries");

			// Setting Checked raises CheckedChanged, which fills the list and selects the first
			// item. The next two lines clear that selection and disable Delete, so the dialog
			// opens with nothing selected.
			ShowAllScalesRadioButton.Checked = true;
			ObjectScalesListBox.ClearSelected();
			DeleteScaleButton.Enabled = false;
			// Attaches a tooltip helper to the scale list box.
			toolTip = new ScaleListForm.ListBoxToolTip();
			toolTip.Initialize(ObjectScalesListBox);
		}


		/// <summary>
		/// Returns true only when at least one annotative object or attribute was found. It returns
		/// false for an empty selection, for a locked or frozen current layer, or when no
		/// annotative items exist, and only that last case shows a message box.
		/// </summary>
		private bool CreateScaleListArrays()
		{
			long numObjects = ss.Count;
			if (numObjects == 0) {
				return false;
			}

			bool bItemsFound = false;

			List<string> subScales = new List<string>();

			Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
			Autodesk.AutoCAD.DatabaseServices.TransactionManager tm = db.TransactionManager;
			// The lock and freeze check below applies to the drawing's current layer (Clayer), not
			// to the layers of the selected objects.
			ObjectId ltrId = db.Clayer;

			using (Transaction tr = tm.StartTransaction())
			{
				LayerTableRecord ltr = tr.GetObject(ltrId,OpenMode.ForRead) as LayerTableRecord;    
				if (ltr.IsLocked || ltr.IsFrozen) // ACAD_9.3c crashes if layer is frozen
					return false;

				// bFirstItem marks the first annotative item found, whether an object or an
				// attribute, not the first selected object. That item's scales seed both tables,
				// while later items only extend allScales and put their names in subScales.
				bool bFirstItem = true;

				for (int i = 0; i < numObjects; i++)
				{
					SelectedObject so = ss[i];
					ObjectIdCollection ids = new ObjectIdCollection();

					// Each subentity is read as an attribute of a block reference. Its subentity
					// index is matched as a 1-based position counting only non-null ids in
					// AttributeCollection. For example, index 2 with ids [A, null, B] picks B.
					SelectedSubObject[] subObjIdsArray = so.GetSubentities();
					if(subObjIdsArray != null)
					{
						// if subobjids, it could mean !add is being used from the profile dialog box
						// or !anno sswd is being applied.
						long count = subObjIdsArray.Length;
						for (int j = 0; j < count ;j++)
						{
							FullSubentityPath path = subObjIdsArray[j].FullSubentityPath;
							SubentityId subentityId= path.SubentId;
							// Only the first id in the path is examined; if it is not a
							// BlockReference, the subentity adds nothing.
							var blockRef = tr.GetObject(path.GetObjectIds()[0], OpenMode.ForRead) as BlockReference;
							if (blockRef != null)
							{
								ObjectId attId = ObjectId.Null;
								var attsCollection = blockRef.AttributeCollection;
								long attCount = 0;
								foreach (ObjectId attId2 in attsCollection)
								{
									if (!attId2.IsNull)
									{
										if ((++attCount) == subentityId.IndexPtr.ToInt64())
										{
											attId = attId2;
											break;
										}
									}
								}
								// If no position matched, attId is still Null and nothing is added
								// for this subentity.
								if (attId.IsValid)
								{
									ids.Add(attId);
								}
							}
						}
					}
					else
					{
						// With no subentities, the selected object itself is the single item to
						// scan.
						ids.Add(so.ObjectId);                                                           
					}
					foreach (ObjectId soId in ids)
					{
						DBObject dbObj = tr.GetObject(soId, OpenMode.ForRead);
						if (dbObj.Annotative == AnnotativeStates.True)
						{
							List<ObjectContext> soContexts = new List<ObjectContext>();
							// The contexts come from the ACDB_ANNOTATIONSCALES collection, and
							// each scale is keyed by its Name in both tables.
							soContexts = ObjectContexts.GetContexts(dbObj, "ACDB_ANNOTATIONSCALES");
							int soContextsCount = soContexts.Count;
							for (int j = 0; j < soContextsCount; j++)
							{
								AnnotationScale sc = soContexts[j] as AnnotationScale;
								ScaleData sd = new ScaleData(sc.PaperUnits, sc.DrawingUnits);
								if (bFirstItem)
								{
									allScales.Add(sc.Name, sd);
									commonScales.Add(sc.Name,sd);
								}
								else
								{
									if (!allScales.Contains(sc.Name))
									{
										allScales.Add(sc.Name,sd);
									}
									// subScales gathers the scale names of the current selected
									// object's items, for the trim that follows the item loop.
									subScales.Add(sc.Name);
								}
							}
							bFirstItem = false;
							bItemsFound = true;
						}
						// A block reference's attributes are scanned whether or not the reference
						// itself is annotative. The exact type comparison means classes derived
						// from BlockReference are not expanded here.
						if (dbObj.GetType() == typeof(BlockReference))
						{
							var blockRef = ((BlockReference)dbObj);
							var blockObjIdCollection = blockRef.AttributeCollection;
							foreach(ObjectId id in blockObjIdCollection)
							{
								if (!id.IsNull)
								{
									var attDef = (Entity)tr.GetObject(id, OpenMode.ForRead);
									if (attDef != null &&  attDef.Annotative == AnnotativeStates.True)
									{
										List<ObjectContext> soContexts = new List<ObjectContext>();
										soContexts = ObjectContexts.GetContexts(attDef, "ACDB_ANNOTATIONSCALES");
										int soContextsCount = soContexts.Count;
										for (int j = 0; j < soContextsCount; j++)
										{
											AnnotationScale sc = soContexts[j] as AnnotationScale;
											ScaleData sd = new ScaleData(sc.PaperUnits, sc.DrawingUnits);
											if (bFirstItem)
											{
												allScales.Add(sc.Name, sd);
												commonScales.Add(sc.Name,sd);
											}
											else
											{
												if (!allScales.Contains(sc.Name))
												{
													allScales.Add(sc.Name,sd);
												}
												subScales.Add(sc.Name);
											}
										}
										bFirstItem = false;
										bItemsFound = true;
									}

								}
							}

						}
					}

					// let's remove those scales from commonScales which are not found in subScales
					if (subScales.Count > 0)
					{
						// The keys are copied to an array first, because removing entries from the
						// Hashtable while enumerating its Keys would invalidate the enumerator.
						string[] itemsArray = new string[commonScales.Keys.Count];
						commonScales.Keys.CopyTo(itemsArray,0);
						for (int itemsCount = itemsArray.Length, j = 0; j < itemsCount; j++)
						{
							if (!subScales.Contains(itemsArray[j]))
							{
								commonScales.Remove(itemsArray[j]);
							}
						}
						subScales.Clear();
					}
				}
				// The transaction only read objects; committing ends it without changes.
				tr.Commit();
			}

			if (!bItemsFound)
			{
				MessageBox.Show(ScaleListStrings.GetString("IDS_NO_ANNOTATIVE_OBJECTS"), HostApplicationServices.Current.Product);
				return false;
			}
		return bItemsFound;
		}

		// should be called by Ok method only
		private void AddScalesToObjectsInSelectionSet()
		{
			// For each pending name found in the drawing's annotation scale collection, one
			// transaction adds that scale to every annotative target in the selection. Names that
			// are not found are skipped.
			Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
			ObjectContextManager ocm = db.ObjectContextManager;
			ObjectContextCollection ctxColl = ocm.GetContextCollection("ACDB_ANNOTATIONSCALES");
			foreach (string addStr in addScales)
			{
				ObjectContext context = ctxColl.GetContext(addStr);
				if (context != null)
				{
					long numObjects = ss.Count;
					using (Transaction tr = db.TransactionManager.StartTransaction())
					{
						for (int i = 0; i < numObjects; i++)
						{
							SelectedObject so = ss[i];
							ObjectIdCollection ids = new ObjectIdCollection();
							// Targets are resolved as in CreateScaleListArrays: a subentity maps
							// to an attribute by its 1-based position among non-null ids, and
							// otherwise the selected object itself is the target.
							SelectedSubObject[] subObjIdsArray = so.GetSubentities();
							if(subObjIdsArray != null)
							{
								// if subobjids, it could mean !add is being used from the profile dialog box
								// or !anno sswd is being applied.
								long count = subObjIdsArray.Length;
								for (int j = 0; j < count ;j++)
								{
									FullSubentityPath path = subObjIdsArray[j].FullSubentityPath;
									SubentityId subentityId= path.SubentId;
									var blockRef = tr.GetObject(path.GetObjectIds()[0], OpenMode.ForRead) as BlockReference;
									if (blockRef == null)
										continue;
									ObjectId attId = ObjectId.Null;
									var attrCollection = blockRef.AttributeCollection;
									long attCount = 0;
									foreach (ObjectId attId2 in attrCollection)
									{
										if (!attId2.IsNull)
										{
											if ((++attCount) == subentityId.IndexPtr.ToInt64())
											{
												attId = attId2;
												break;
											}
										}
									}
									if (attId.IsValid)
									{
										ids.Add(attId);
									}
								}
							}
							else
							{
								ids.Add(so.ObjectId);                                                           
							}
							foreach (ObjectId soId in ids)
							{
								// The HasContext check stops a scale from being added twice to the
								// same object.
								DBObject dbObj = tr.GetObject(soId, OpenMode.ForWrite);
								if (dbObj.Annotative == AnnotativeStates.True)
								{
									if (!ObjectContexts.HasContext(dbObj,context)) 
									{
										ObjectContexts.AddContext(dbObj, context);
									}                                               
								}
								// for block attributes and  attributes definions
								else if (dbObj.GetType() == typeof(BlockReference))
								{
									BlockReference blockRef = (BlockReference) dbObj;
									foreach(ObjectId id in blockRef.AttributeCollection) 
									{
										if (!id.IsNull)
										{
											var attDef = (Entity) tr.GetObject(id, OpenMode.ForWrite);
											if (attDef != null && attDef.Annotative == AnnotativeStates.True &&
												!ObjectContexts.HasContext(attDef,context))
											{
												ObjectContexts.AddContext(attDef,context);
											}
										}
									}

									// Constant attribute definitions exist only in the block
									// definition, not in AttributeCollection, so the definition's
									// entities are walked as well and non-constant definitions are
									// skipped.
									var btr = tr.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
									if (btr != null)
									{
										using(var enumerator = btr.GetEnumerator())
										{
											while(enumerator.MoveNext())
											{
												var soId2 = enumerator.Current;
												var member = tr.GetObject(soId2, OpenMode.ForWrite) as AttributeDefinition;
												if (member != null && member.Constant)
												{
													var attDefWr = (DBObject)member;
													if (attDefWr.Annotative == AnnotativeStates.True &&
														!ObjectContexts.HasContext(attDefWr, context))
													{
														ObjectContexts.AddContext(attDefWr, context);
													}
												}
											}
										}
									}
								}
							}
						}
						// Each scale name commits its own transaction, so scales processed earlier
						// stay applied even if a later one fails.
						tr.Commit();
					}
				}
			}
		}

		// should be called by Ok method only
		private void DeleteScalesFromObjectsInSelectionSet()
		{
			// Follows the add pass with one transaction per pending name, looking up the database
			// and the context collection again for each name.
			foreach (string deleteStr in deleteScales)
			{
				Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
				ObjectContextManager ocm = db.ObjectContextManager;
				ObjectContextCollection ctxColl = ocm.GetContextCollection("ACDB_ANNOTATIONSCALES");
				ObjectContext context = ctxColl.GetContext(deleteStr);
				if (context != null)
				{
					long numObjects = ss.Count;
					using (Transaction tr = db.TransactionManager.StartTransaction())
					{
						for (int i = 0; i < numObjects; i++)
						{
							SelectedObject so = ss[i];
							ObjectIdCollection ids = new ObjectIdCollection();
							SelectedSubObject[] subObjIdsArray = so.GetSubentities();
							if(subObjIdsArray != null)
							{
								// if subobjids, it could mean !add is being used from the profile dialog box
								// or !anno sswd is being applied.
								long count = subObjIdsArray.Length;
								for (int j = 0; j < count ;j++)
								{
									FullSubentityPath path = subObjIdsArray[j].FullSubentityPath;
									SubentityId subentityId= path.SubentId;
									var blockRef = tr.GetObject(path.GetObjectIds()[0], OpenMode.ForRead) as BlockReference;
									if (blockRef == null)
										continue;
									ObjectId attId = ObjectId.Null;
									var attrCollection = blockRef.AttributeCollection;
									long attCount = 0;
									foreach (ObjectId attId2 in attrCollection)
									{
										if (!attId2.IsNull)
										{
											if ((++attCount) == subentityId.IndexPtr.ToInt64())
											{
												attId = attId2;
												break;
											}
										}
									}
									if (attId.IsValid)
									{
										ids.Add(attId);
									}
								}
							}
							else
							{
								ids.Add(so.ObjectId);                                                           
							}
							foreach (ObjectId soId in ids)
							{
								DBObject dbObj = tr.GetObject(soId, OpenMode.ForWrite);
								if (dbObj.Annotative == AnnotativeStates.True)
								{
									List<ObjectContext> soContexts = new List<ObjectContext>();
									// Count > 1 keeps at least one scale on every annotative
									// object. An object with only 1:1 keeps 1:1, while an object
									// with 1:1 and 1:2 loses 1:1.
									soContexts = ObjectContexts.GetContexts(dbObj, "ACDB_ANNOTATIONSCALES");
									// object must have more then one scale to remove its existing scale
									if (soContexts.Count > 1 && ObjectContexts.HasContext(dbObj, context))
									{
										ObjectContexts.RemoveContext(dbObj, context);
									}                                               
								}
								else if (dbObj.GetType() == typeof(BlockReference))
								{
									BlockReference blockRef = (BlockReference) dbObj;
									foreach(ObjectId id in blockRef.AttributeCollection)
									{
										if (!id.IsNull)
										{
											var attDef = (Entity) tr.GetObject(id, OpenMode.ForWrite);
											if (attDef != null && attDef.Annotative == AnnotativeStates.True)
											{
												List<ObjectContext> soContexts = new List<ObjectContext>();
												soContexts = ObjectContexts.GetContexts(attDef, "ACDB_ANNOTATIONSCALES");
												// object must have more then one scale to remove its existing scale
												if (soContexts.Count > 1 && ObjectContexts.HasContext(attDef, context))
												{
													ObjectContexts.RemoveContext(attDef, context);
												}
											}
										}
									}

									// Constant attribute definitions in the block definition
									// follow the same rule of keeping the last scale.
									var btr = tr.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead) as BlockTableRecord;
									if (btr != null)
									{
										using(var enumerator = btr.GetEnumerator())
										{
											while(enumerator.MoveNext())
											{
												var soId2 = enumerator.Current;
												var member = tr.GetObject(soId2, OpenMode.ForWrite) as AttributeDefinition;
												if (member != null && member.Constant)
												{
													var attDefWr = (DBObject)member;
													if (attDefWr.Annotative == AnnotativeStates.True)
													{
														List<ObjectContext> soContexts = new List<ObjectContext>();
														soContexts = ObjectContexts.GetContexts(attDefWr, "ACDB_ANNOTATIONSCALES");
														// object must have more then one scale to remove its existing scale
														if (soContexts.Count > 1 && ObjectContexts.HasContext(attDefWr, context))
														{
															ObjectContexts.RemoveContext(attDefWr, context);
														}
													}
												}
											}
										}
									}
								}
							}
						}
						tr.Commit();
					}
				}
			}
		}


		private void ObjectScaleList_Load(object sender, System.EventArgs e)
		{

		}

		/// <summary>
		/// Delete is disabled whenever every item is selected, including the case of an empty list
		/// with no selection (0 == 0), so the list can never be emptied by one delete.
		/// </summary>
		private void ObjectScaleListBox_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			int noOfItems = ObjectScalesListBox.Items.Count;
			if (ObjectScalesListBox.SelectedIndices.Count == noOfItems)
			{
				DeleteScaleButton.Enabled = false;
			}
			else
			{
				DeleteScaleButton.Enabled = true;
			}

			// When several items are selected, no single scale is described.
			if (ObjectScalesListBox.SelectedIndices.Count > 1)
			{
				ObjectScaleDescTextBox.Text = varies;
			}
			else
			{
				int index = ObjectScalesListBox.SelectedIndex;
				if (index < 0 || index >= noOfItems)
					return;
				// ListBox.Text gives the selected item's text, which is found in allScales by a
				// linear scan; if it is absent, the units fall back to 0 and 0.
				string itemString = ObjectScalesListBox.Text;
				ScaleData sd = new ScaleData(0,0);
				foreach (DictionaryEntry de in allScales)
				{
					if (de.Key.Equals(itemString))
					{
						sd = (ScaleData) de.Value;
						break;
					}
				}
				// Builds the text paper units = drawing units with invariant number formatting.
				// For example, 1 and 50 give "1 " plus the singular paper label, then " = 50 "
				// plus the plural drawing label. The exact comparison with 1 picks the singular
				// word.
				ObjectScaleDescTextBox.Text =  "{0} ".FormatInvariant(sd.paperUnits);
				if (sd.paperUnits == 1)
				{
					ObjectScaleDescTextBox.Text += statusLabels[0].FormatInvariant();
				}
				else
				{
					ObjectScaleDescTextBox.Text += statusLabels[1].FormatInvariant();
				}
				ObjectScaleDescTextBox.Text += " = {0} ".FormatInvariant(sd.drawingUnits);
				if (sd.drawingUnits == 1)
				{
					ObjectScaleDescTextBox.Text += statusLabels[2].FormatInvariant();
				}
				else
				{
					ObjectScaleDescTextBox.Text += statusLabels[3].FormatInvariant();
				}
			}
		}


		private void AddScaleButton_Click(object sender, System.EventArgs e)
		{
			List<string> addScalesArray = new List<string>();
            List<string> scaleList = new List<string>();
            ObjectIdCollection idsArray = new ObjectIdCollection();
            int[] defaultScaleIndex = { 0 };
            List<double> pArray = new List<double>();
            List<double> dArray = new List<double>();
            int[] numScales = { 0 };
            // Only scaleList is read after this call; the other arguments are not used here.
            ScaleListHelpers.loadScaleList(idsArray, defaultScaleIndex, scaleList, pArray, dArray, numScales);

            // The offered candidates are the listed scales that are not in commonScales, so a
            // scale held by only some of the objects can still be offered.
            foreach (string scale in scaleList)
			{
				if (!commonScales.Contains(scale))
				{
					addScalesArray.Add(scale);
				}
			}
			ObjectScaleListAddForm addScaleForm = new ObjectScaleListAddForm(addScalesArray);
			if (Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(this, addScaleForm) == DialogResult.OK)
			{
				addScalesArray = addScaleForm.selectedScales;
				ObjectContextCollection ctxColl = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES");
				// Each chosen name that resolves to a context enters both tables, leaves
				// deleteScales and is recorded once in addScales, so adding a scale cancels a
				// pending delete of it.
				foreach (string addStr in addScalesArray)
				{
					ObjectContext context = ctxColl.GetContext(addStr);
					if (context != null)
					{
						AnnotationScale sc = context as AnnotationScale;
						ScaleData sd = new ScaleData(sc.PaperUnits, sc.DrawingUnits);
						if (!allScales.Contains(addStr))
						{
							allScales.Add(addStr,sd);
						}
						if(!commonScales.Contains(addStr))
						{
							commonScales.Add(addStr, sd);
						}
						deleteScales.Remove(addStr);
						if (!addScales.Contains(addStr))
						{
							addScales.Add(addStr);
						}
					}
				}
				// Every chosen name is added to the list box once, whether or not its context
				// lookup succeeded.
				foreach (string addScale in addScalesArray)
				{
					if (!ObjectScalesListBox.Items.Contains(addScale))
					{
						ObjectScalesListBox.Items.Add(addScale);
					}
				}
				// Rebuilds the list in sorted order by copying the items out, sorting them with
				// Array.Sort and adding them back, which matches the order the radio handlers use.
				string[] sortArray = new string[ObjectScalesListBox.Items.Count];
				ObjectScalesListBox.Items.CopyTo(sortArray,0);
				Array.Sort(sortArray);
				ObjectScalesListBox.Items.Clear();

				foreach (string item in sortArray)
				{
					ObjectScalesListBox.Items.Add(item);
				}
			}
			// Selecting the first item raises SelectedIndexChanged, which refreshes the
			// description and the Delete button, even when the add dialog was cancelled.
			if (ObjectScalesListBox.Items.Count > 0)
			{
				ObjectScalesListBox.SetSelected(0, true);
			}
		}

		private void DeleteScaleButton_Click(object sender, System.EventArgs e)
		{
			if (ObjectScalesListBox.SelectedItems.Count > 0)
			{
				// The selected items are copied first, because removing entries from Items changes
				// SelectedItems while it is being enumerated.
				string[] selectedItems = new string[ObjectScalesListBox.SelectedItems.Count];
				ObjectScalesListBox.SelectedItems.CopyTo(selectedItems, 0);
				foreach (string item in selectedItems)
				{
					// The name is removed from both tables, so switching radio buttons does not
					// bring it back. The objects themselves change only on OK.
					deleteScales.Add(item);
					ObjectScalesListBox.Items.Remove(item);
					allScales.Remove(item);
					commonScales.Remove(item);
				}
			}
			if (ObjectScalesListBox.Items.Count > 0)
			{
				ObjectScalesListBox.SetSelected(0, true);
			}
		}

		/// <summary>
		/// Rebuilds the list from allScales sorted by name and selects the first entry; with no
		/// scales the list stays empty and Delete is disabled. The handler runs on every change of
		/// Checked, on or off.
		/// </summary>
		private void ShowAllScalesRadioButton_CheckedChanged(object sender, System.EventArgs e)
		{
			ObjectScalesListBox.Items.Clear();
			if (allScales.Count > 0)
			{
				DeleteScaleButton.Enabled = true;
				string[] itemsArray = new String[allScales.Keys.Count];
				allScales.Keys.CopyTo(itemsArray,0);
				Array.Sort(itemsArray);

				foreach (string item in itemsArray)
				{
					ObjectScalesListBox.Items.Add(item);
				}
				ObjectScalesListBox.SetSelected(0, true);
			}
			else
			{
				DeleteScaleButton.Enabled = false;
			}
		}

		/// <summary>
		/// Does the same as the All handler, but takes its entries from commonScales.
		/// </summary>
		private void ShowCommonScalesRadioButton_CheckedChanged(object sender, System.EventArgs e)
		{
			ObjectScalesListBox.Items.Clear();
			if (commonScales.Count > 0)
			{
				DeleteScaleButton.Enabled = true;

				String[] itemsArray = new String[commonScales.Keys.Count];
				commonScales.Keys.CopyTo(itemsArray,0);
				Array.Sort(itemsArray);

				foreach (string item in itemsArray)
				{
					ObjectScalesListBox.Items.Add(item);
				}
				ObjectScalesListBox.SetSelected(0, true);
			}
			else
			{
				DeleteScaleButton.Enabled = false;
			}
		}

		private void OkButton_Click(object sender, System.EventArgs e)
		{
			// Additions run before deletions, so a scale added and then deleted in one session
			// ends up removed wherever the object keeps at least one other scale. The OK button's
			// DialogResult closes the form after this handler.
			AddScalesToObjectsInSelectionSet();
			DeleteScalesFromObjectsInSelectionSet();
		}

		private void cancelButton_Click(object sender, System.EventArgs e)
		{
			// Clears only the list box: the pending add and delete lists are left alone, and
			// nothing is written to the drawing, because the apply passes run from OK alone.
			ObjectScalesListBox.Items.Clear();
		}

		private void helpButton_Click(object sender, System.EventArgs e)
		{
			// Opens the help topic registered in the constructor.
			helpProvider.InvokeHelp();
		}
	}
}
