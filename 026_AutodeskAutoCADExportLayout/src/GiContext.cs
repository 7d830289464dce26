/*
 * Supplies a graphics context for drawing an entity from the source database, resolving ByBlock
 * and ByLayer line weight, plot style and color. PushBlockReference puts a block reference's
 * layer, color, line weight and plot style onto a stack as drawing enters it, and
 * PopBlockReference removes it on the way out, so the calls must be paired. The ByBlock getters
 * walk that stack from the most recently pushed reference outward. They take the first value that
 * is not ByBlock, reading the layer through a short transaction when that value is ByLayer.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.ExportLayout
{
  internal sealed class GiContext : GraphicsInterface.Context
  {
    private Stack<BlockRefProperties> _propertyStack;
    private Database _database;
    private GiDrawableTraits _subEntTraits;

    public GiContext(Database srcDb, GiDrawableTraits traits)
    {
      _database = srcDb;
      _propertyStack = new Stack<BlockRefProperties>();
      _subEntTraits = traits;
    }

    /// <summary>
    /// Example: if the inner reference is ByBlock and an outer one has LineWeight035, the result is
    /// LineWeight035. If every reference is ByBlock, or none is pushed, the result is the default
    /// line weight.
    /// </summary>
    public override LineWeight ByBlockLineWeight
    {
      get
      {
        foreach (BlockRefProperties properties in _propertyStack)
        {
          if (properties._LineWeight != LineWeight.ByBlock)
          {
            if (properties._LineWeight == LineWeight.ByLayer)
            {
              using (Transaction tr = _database.TransactionManager.StartTransaction())
              {
                return (tr.GetObject(properties._LayerId, OpenMode.ForRead, false) as LayerTableRecord).LineWeight;
              }
            }
            return properties._LineWeight;
          }
        }
        return LineWeight.ByLineWeightDefault;
      }
    }

    public override ObjectId ByBlockPlotStyleNameId
    {
      get
      {
        foreach (BlockRefProperties properties in _propertyStack)
        {
          if (properties._PlotStyle.Type != PlotStyleNameType.PlotStyleNameByBlock)
          {
            if (properties._PlotStyle.Type == PlotStyleNameType.PlotStyleNameByLayer)
            {
              using (Transaction tr = _database.TransactionManager.StartTransaction())
              {
                return (tr.GetObject(properties._LayerId, OpenMode.ForRead, false) as LayerTableRecord).PlotStyleNameId;
              }
            }
            // A reference whose plot style is the dictionary default stops the walk and falls
            // through to the plot style dictionary's default entry. That is the same result as an
            // empty stack or one holding only ByBlock.
            if (properties._PlotStyle.Type == PlotStyleNameType.PlotStyleNameIsDictDefault)
            {
              break;
            }
            return properties._PlotStyle.Id;
          }
        }
        using (Transaction tr = _database.TransactionManager.StartTransaction())
        {
          return (tr.GetObject(_database.PlotStyleNameDictionaryId, OpenMode.ForRead, false) as DictionaryWithDefaultDictionary).DefaultId;
        }
      }
    }

    public override Database Database { get { return _database; } }

    /// <summary>
    /// The sub-entity's own color is returned as is unless it is ByBlock or ByLayer. ByLayer reads
    /// the sub-entity's layer, while ByBlock walks the stack like the other getters and uses ACI 7
    /// when no reference supplies a color.
    /// </summary>
    public override EntityColor EffectiveColor
    {
      get
      {
        EntityColor returnColor = _subEntTraits.TrueColor;
        if (returnColor.IsByBlock || _subEntTraits.TrueColor.IsByLayer)
        {
          returnColor = _subEntTraits.TrueColor;
          if (returnColor.IsByLayer)
          {
            using (Transaction tr = _database.TransactionManager.StartTransaction())
            {
              returnColor = (tr.GetObject(_subEntTraits.Layer, OpenMode.ForRead, false) as LayerTableRecord).EntityColor;
            }
          }
          else
          {
            bool found = false;
            foreach (BlockRefProperties properties in _propertyStack)
            {
              if (!properties._Color.IsByBlock)
              {
                if (properties._Color.IsByLayer)
                {
                  using (Transaction tr = _database.TransactionManager.StartTransaction())
                  {
                    returnColor = (tr.GetObject(properties._LayerId, OpenMode.ForRead, false) as LayerTableRecord).EntityColor;
                  }
                }
                else
                {
                  returnColor = properties._Color;
                }
                found = true;
                break;
              }
            }
            if (!found)
            {
              return Color.FromColorIndex(ColorMethod.ByAci, 7).EntityColor;
            }
          }
        }
        return returnColor;
      }
    }

    public override bool IsBoundaryClipping { get { return false; } }

    /// <summary>
    /// True while at least one block reference has been pushed, that is, while drawing inside a
    /// nested block.
    /// </summary>
    public override bool IsNesting { get { return _propertyStack.Count > 0; } }

    public override bool IsPlotGeneration { get { return false; } }

    public override bool IsPostScriptOut { get { return false; } }

    public override bool SupportsTrueTypeText { get { return true; } }

    public override void DisableFastMoveDrag()
    {
    }

    public void PushBlockReference(BlockReference blockref)
    {
      BlockRefProperties properties = new BlockRefProperties(blockref);
      _propertyStack.Push(properties);
    }

    public void PopBlockReference()
    {
      _propertyStack.Pop();
    }
  }

  /// <summary>
  /// Values of one block reference read at push time: its layer, for ByLayer lookups, and its
  /// color, line weight and plot style.
  /// </summary>
  internal sealed class BlockRefProperties
  {
    public ObjectId _LayerId;
    public EntityColor _Color;
    public LineWeight _LineWeight;
    public PlotStyleDescriptor _PlotStyle;

    public BlockRefProperties(BlockReference blockref)
    {
      _LayerId = blockref.LayerId;
      _Color = blockref.EntityColor;
      _LineWeight = blockref.LineWeight;
      _PlotStyle = blockref.PlotStyleNameId;
    }
  }
}
