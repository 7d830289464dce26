/*
 * Lets the user drag a table entity to an insertion point and then adds it to the current space of
 * the working database. The constructor builds the point prompt once. During PlaceTable, the
 * editor's drag loop repeatedly calls Sampler, which records the cursor point, and Update, which
 * moves the table to that point. Append then writes the entity, but only if it has no object id
 * yet.
 */
using System;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
  public class AcDxTableJig : EntityJig
  {
    private Point3d m_ptInsert;

    private JigPromptPointOptions m_jigOptions;

    public AcDxTableJig(Table table)
      : base(table)
    {
      m_jigOptions = new JigPromptPointOptions();
      m_jigOptions.Message = LocalResources.GetString("Prompt.InsertionPoint");
      m_jigOptions.UserInputControls = (UserInputControls.Accept3dCoordinates
        |UserInputControls.GovernedByOrthoMode
        |UserInputControls.NullResponseAccepted
        |UserInputControls.NoZeroResponseAccepted
        |UserInputControls.NoNegativeResponseAccepted);
    }

    public Point3d Position
    {
      get { return this.m_ptInsert; }
      set { this.m_ptInsert = value; }
    }

    protected override bool Update()
    {
      ((Table)this.Entity).Position = this.Position;
      return true;
    }

    protected override SamplerStatus Sampler(JigPrompts prompts)
    {
      PromptPointResult prResult = prompts.AcquirePoint(m_jigOptions);

      if (prResult.Status == PromptStatus.OK)
      {
        // Returning NoChange for an unchanged point lets the drag loop skip Update and the redraw.
        if (this.m_ptInsert == prResult.Value)
          return SamplerStatus.NoChange;
        this.m_ptInsert = prResult.Value;
      }
      return SamplerStatus.OK;
    }

    public PromptResult PlaceTable()
    {
      return Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.Drag(this);
    }

    public ObjectId Append()
    {
      return this.Append(this.Entity);
    }

    public ObjectId Append(Entity ent)
    {
      // This stays the value built from IntPtr.Zero when the entity already belongs to a database,
      // so no new id is produced for it.
      ObjectId id = new ObjectId(IntPtr.Zero);
      if (ent.ObjectId.IsNull)
      {
        Database db = HostApplicationServices.WorkingDatabase;
        TransactionManager tMgr = db.TransactionManager;
        using (Transaction t = tMgr.StartTransaction())
        {
          id = ((BlockTableRecord)tMgr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite, false)).AppendEntity(ent);
          tMgr.AddNewlyCreatedDBObject(ent, true);
          t.Commit();
        }
      }
      return id;
    }
  }
}
