/*
 * Represents one item recorded while drawing an entity: either a drawn database object or a
 * property value (colour, lineweight, layer, linetype or text style name, plot style, linetype
 * scale), tagged with its kind. Each typed getter checks the tag and throws WrongObjectType on a
 * mismatch, so callers test the Is flags first. DrawnGeometryCollector walks the ingredients in
 * order, appending geometry and handing every other ingredient to SetPropertyAsCurrent, so each
 * property change applies to the geometry that follows it. Plot styles are held as a name or a
 * type without any database id.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.ExportLayout
{
    internal sealed class ObjectIngredient
    {
        /// <summary>
        /// Says which kind _ing holds; only the constructors assign it.
        /// </summary>
        private IngType _dataType;
        /// <summary>
        /// The value itself, boxed when it is a struct or a number; getters cast it back according
        /// to _dataType.
        /// </summary>
        private object _ing;

        /// <summary>
        /// No null check: a null object is stored, and the Geometry getter later throws
        /// WrongObjectType for it.
        /// </summary>
        internal ObjectIngredient(DBObject dbobj)
        {
            _ing = dbobj;
            _dataType = IngType.Geometry;
        }

        internal ObjectIngredient(EntityColor clr)
        {
            _ing = clr;
            _dataType = IngType.Color;
        }
        internal ObjectIngredient(LineWeight lw)
        {
            _ing = lw;
            _dataType = IngType.LineWeight;
        }
        /// <summary>
        /// One constructor serves the three name kinds, so the tag must be Layer, Linetype or
        /// TextStyle, and any other tag throws WrongObjectType. The name itself is not checked, and
        /// a null name throws only when its getter is read.
        /// </summary>
        internal ObjectIngredient(string nam, IngType typ)
        {
            if (typ != IngType.Layer && typ != IngType.Linetype && typ != IngType.TextStyle)
            {
                throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType, "Incorrect ingredient type");
            }

            _ing = nam;
            _dataType = typ;
        }

        internal ObjectIngredient(PlotStyleIndependentDescriptor psid)
        {
            _ing = psid;
            _dataType = IngType.PlotStyle;
        }

        /// <summary>
        /// Only LinetypeScale is accepted; for example new ObjectIngredient(2.0, IngType.Layer)
        /// throws WrongObjectType.
        /// </summary>
        internal ObjectIngredient(double value, IngType typ)
        {
            if (typ != IngType.LinetypeScale)
            {
                throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType, "Incorrect ingredient type");
            }
            _ing = value;
            _dataType = typ;
        }


        internal bool IsGeometry
        {
            get
            {
                return (_dataType == IngType.Geometry);
            }
        }
        internal bool IsColor
        {
            get
            {
                return (_dataType == IngType.Color);
            }
        }
        internal bool IsLayer
        {
            get
            {
                return (_dataType == IngType.Layer);
            }
        }
        internal bool IsLinetype
        {
            get
            {
                return (_dataType == IngType.Linetype);
            }
        }
        internal bool IsLineWeight
        {
            get
            {
                return (_dataType == IngType.LineWeight);
            }
        }
        internal bool IsPlotStyle
        {
            get
            {
                return (_dataType == IngType.PlotStyle);
            }
        }
        internal bool IsTextStyle
        {
            get
            {
                return (_dataType == IngType.TextStyle);
            }
        }

        internal bool IsLinetypeScale
        {
            get
            {
                return (_dataType == IngType.LinetypeScale);
            }
        }
        internal DBObject Geometry
        {
            get
            {
                if (_dataType != IngType.Geometry)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                // Both the tag and the stored type are checked, so a null object stored as
                // geometry also throws WrongObjectType.
                DBObject ret = _ing as DBObject;
                if (ret == null)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                return ret;
            }
        }

        internal EntityColor Color
        {
            get
            {
                if (_dataType != IngType.Color)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                // The direct cast cannot fail here, because only the EntityColor constructor sets
                // the Color tag.
                return (EntityColor)_ing;
            }
        }

        internal string LayerName
        {
            get
            {
                string ret;

                if (_dataType != IngType.Layer)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                // The as-cast turns a null name into a thrown WrongObjectType instead of passing
                // null on to the table lookups.
                ret = _ing as String;
                if (ret == null)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                return ret;
            }
        }
        internal string LinetypeName
        {
            get
            {
                string ret;

                if (_dataType != IngType.Linetype)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                ret = _ing as String;
                if (ret == null)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                return ret;
            }
        }
        internal LineWeight LineWeight
        {
            get
            {
                if (_dataType != IngType.LineWeight)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                return (LineWeight)_ing;
            }
        }
        internal string PlotStyleName
        {
            get
            {
                if (_dataType != IngType.PlotStyle)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                PlotStyleIndependentDescriptor plotStyleDescription = (PlotStyleIndependentDescriptor)_ing;
                // A descriptor built from a type alone has a null name, so this throws
                // NilPlotStyleTypeError for it; SetPropertyAsCurrent reads the name only when the
                // type is NamedPlotStyle.
                if (plotStyleDescription.Name == null)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NilPlotStyleTypeError);
                }
                return plotStyleDescription.Name;
            }
        }

        internal PlotStyleNameType PlotStyleType
        {
            get
            {
                if (_dataType != IngType.PlotStyle)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }

                PlotStyleIndependentDescriptor plotStyleDescription = (PlotStyleIndependentDescriptor)_ing;
                return plotStyleDescription.Type;
            }
        }

        internal string TextStyleName
        {
            get
            {
                string ret;
                if (_dataType != IngType.TextStyle)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                ret = _ing as String;
                if (ret == null)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                return ret;
            }
        }

        internal double LinetypeScale
        {
            get
            {
                if (_dataType != IngType.LinetypeScale)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
                }
                return ((double)_ing);
            }
        }

        /// <summary>
        /// Makes the held property the database's current one for new objects, looking names up
        /// through the caller's transaction. A name missing from its table, or a null id, leaves
        /// the current value as it was and raises no error. Geometry ingredients throw;
        /// linetype-scale ingredients match no branch and change nothing.
        /// </summary>
        internal void SetPropertyAsCurrent(Database db, Transaction trans)
        {
            if (IsGeometry == true)
            {
                throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType, "Current ingredient is not a property");
            }
            if (IsLayer == true)
            {
                LayerTable table = trans.GetObject(db.LayerTableId, OpenMode.ForRead) as LayerTable;
                // For example a Layer ingredient named "0" sets Clayer to that layer's id, while a
                // name the target database lacks falls through and Clayer keeps its previous
                // layer.
                if (table != null && table.Has(LayerName) == true)
                {
                    ObjectId entId = table[LayerName];
                    if (!entId.IsNull)
                    {
                        db.Clayer = entId;
                        return;
                    }
                }
            }
            else if (IsLinetype == true)
            {
                LinetypeTable table = trans.GetObject(db.LinetypeTableId, OpenMode.ForRead) as LinetypeTable;
                if (table != null && table.Has(LinetypeName) == true)
                {
                    ObjectId entId = table[LinetypeName];
                    if (!entId.IsNull)
                    {
                        db.Celtype = entId;
                        return;
                    }
                }
            }
            else if (IsTextStyle == true)
            {
                TextStyleTable table = trans.GetObject(db.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;
                if (table != null && table.Has(TextStyleName) == true)
                {
                    ObjectId entId = table[TextStyleName];
                    if (!entId.IsNull)
                    {
                        db.Textstyle = entId;
                        return;
                    }
                }
            }
            else if (IsPlotStyle == true)
            {
                // Named plot styles are looked up by name in the plot style name dictionary; not
                // finding one leaves PlotStyleNameId unchanged.
                if (PlotStyleType == PlotStyleNameType.NamedPlotStyle)
                {
                    DBDictionary table = trans.GetObject(db.PlotStyleNameDictionaryId, OpenMode.ForRead) as DBDictionary;
                    if (table != null && table.Contains(PlotStyleName) == true)
                    {
                        ObjectId entid = table.GetAt(PlotStyleName);
                        if (!entid.IsNull)
                        {
                            db.PlotStyleNameId = new PlotStyleDescriptor(entid, PlotStyleNameType.NamedPlotStyle);
                            return;
                        }
                    }
                }
                else
                {
                    // Other plot style types need no object, so the descriptor carries
                    // ObjectId.Null and only the type, and is set without a lookup.
                    db.PlotStyleNameId = new PlotStyleDescriptor(ObjectId.Null, PlotStyleType);
                    return;
                }
            }
            else if (IsColor == true)
            {
                // The stored EntityColor is converted to a Color because Cecolor takes that type.
                Color hostCAecolor = Autodesk.AutoCAD.Colors.Color.FromEntityColor(Color);
                db.Cecolor = hostCAecolor;
            }
            else if (IsLineWeight == true)
            {
                // Lineweights are enumerated values and go straight to Celweight with no lookup.
                db.Celweight = LineWeight;
            }
        }

        /// <summary>
        /// The kinds an ingredient can hold; LinetypeScale is the only kind stored as a double.
        /// </summary>
        internal enum IngType
        {
            Geometry,
            Color,
            Layer,
            Linetype,
            LineWeight,
            PlotStyle,
            TextStyle,
            LinetypeScale
        }

    }

    /// <summary>
    /// Keeps a plot style by name or by type only, with no database id; SetPropertyAsCurrent
    /// resolves the name in the database it is given.
    /// </summary>
    struct PlotStyleIndependentDescriptor
    {
        internal string Name;
        internal PlotStyleNameType Type;

        /// <summary>
        /// Leaves Name null, so reading PlotStyleName for such an ingredient throws.
        /// </summary>
        internal PlotStyleIndependentDescriptor(PlotStyleNameType t)
        {
            Name = null;
            Type = t;
        }

        /// <summary>
        /// A name always implies the NamedPlotStyle type.
        /// </summary>
        internal PlotStyleIndependentDescriptor(string n)
        {
            Name = n;
            Type = PlotStyleNameType.NamedPlotStyle;
        }
    }
}
