using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using System;

namespace Autodesk.AutoCAD.ExportLayout
{
	//Summary:
	//    Defines a default implementation of the Autodesk.AutoCAD.GraphicsInterface.DrawableTraits
	//    class.
	internal sealed class GiDrawableTraits : Autodesk.AutoCAD.GraphicsInterface.DrawableTraits
	{
		private short _aciColor;
		private int _drawFlags;
		private Autodesk.AutoCAD.GraphicsInterface.FillType _fillType;
		private Autodesk.AutoCAD.DatabaseServices.ObjectId _sourceLayerId;
		private Autodesk.AutoCAD.DatabaseServices.ObjectId _sourceLinetypeId;
		private double _linetypeScale;
		private Autodesk.AutoCAD.DatabaseServices.LineWeight _lineWeight;
		private Autodesk.AutoCAD.GraphicsInterface.Mapper _texMapper;
		private Autodesk.AutoCAD.DatabaseServices.ObjectId _sourceMaterialId;
		private Autodesk.AutoCAD.DatabaseServices.PlotStyleDescriptor _sourcePlotStyle;
		private bool _sectionable;
		private bool _sectionOnlyGeometry;
		private Autodesk.AutoCAD.GraphicsInterface.ShadowFlags _shadowFlags;
		private Autodesk.AutoCAD.GraphicsInterface.Fill _fill;
		private double _thickness;
		private Autodesk.AutoCAD.Colors.EntityColor _trueColor;
		private Autodesk.AutoCAD.DatabaseServices.ObjectId _sourceVisualStyleId;
		private Autodesk.AutoCAD.Colors.Transparency _transparency;
		/// <summary>
		/// Holds a copy of the ingredients passed by reference; if DisplayIngredients is a struct,
		/// appends land in this copy, not in the caller's variable.
		/// </summary>
		private DisplayIngredients _ingredients;
		/// <summary>
		/// Initialize runs before the ingredients are stored, so the defaults are never recorded as
		/// ingredients.
		/// </summary>
		public GiDrawableTraits(ref DisplayIngredients ing)
		{
			Initialize();
			_ingredients = ing;
		}
		//Summary:
		//    Returns or sets the AutoCAD Color Index (ACI) for this Drawable.
		//
		//Remarks:
		//    Setting the Color property to 0 (ByBlock) or 256 (ByLayer) tells the AutoCAD
		//    color mapper to use the BlockReference or Layer color specification for this
		//    object instead of that specified directly by this object (or the subentity
		//    of this object which is currently being processed).
		public override short Color 
		{
			set
			{
				_aciColor = value;
				// An ACI value is converted to an EntityColor so both colour setters record the
				// same kind of value and can be compared with Equals.
				EntityColor trueColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, _aciColor).EntityColor;
				// Only a real change is recorded; setting the same index twice adds one
				// ingredient, not two.
				if (!_trueColor.Equals(trueColor))
				{
					_trueColor = trueColor;
					_ingredients.Append(_trueColor);
				}
			}
			get
			{
				return _aciColor;
			}
		}

		//Summary:
		//    Returns or sets various system controlled display parameters.
		public override int DrawFlags 
		{
			set
			{
				_drawFlags = value;
			}
			get
			{
				return _drawFlags;
			}
		}


		//Summary:
		//    Returns or sets the solid-fill mode.
		public override Autodesk.AutoCAD.GraphicsInterface.FillType FillType 
		{
			set
			{
				_fillType = value;
			}

			get
			{
				return _fillType;
			}

		}

		//Summary:
		//    Returns or sets the ObjectId of the layer of this Drawable.
		public override Autodesk.AutoCAD.DatabaseServices.ObjectId Layer 
		{
			set
			{
				// A null id is ignored and the previous layer is kept, so a layer is never reset
				// to empty through this setter.
				if (_sourceLayerId != value && !value.IsNull)
				{
					_sourceLayerId = value;

					// LayerName opens a transaction on every change, so the name is looked up only
					// when the id actually differs.
					string layerName = LayerName;
					// An empty name means the id was invalid, had no database or was not a layer
					// record; nothing is recorded then.
					if (layerName.Length > 0)
					{
						_ingredients.Append(layerName, ObjectIngredient.IngType.Layer);
					}
				}
			}
			get
			{
				return _sourceLayerId;
			}
		}

		//Summary:
		//    Sets the Linetype ID for this drawable.
		public override Autodesk.AutoCAD.DatabaseServices.ObjectId LineType 
		{
			set
			{
				// Same rule as Layer: null or unchanged ids are ignored and the name is recorded
				// only when it is non-empty.
				if (_sourceLinetypeId != value && !value.IsNull)
				{
					_sourceLinetypeId = value;
				
					string lineTypeName = LineTypeName;
					if (lineTypeName.Length > 0)
					{
						_ingredients.Append(lineTypeName, ObjectIngredient.IngType.Linetype);
					}
				}
			}
			get
			{
				return _sourceLinetypeId;
			}
		}

		//Summary:
		//    Sets the linetype scale for this drawable object.
		public override double LineTypeScale 
		{
			set
			{
				// Exact double comparison: any difference, however small, records a new scale
				// ingredient.
				if (_linetypeScale != value)
				{
					_linetypeScale = value;
					_ingredients.Append(_linetypeScale, ObjectIngredient.IngType.LinetypeScale);
				}
			}
			get
			{
				return _linetypeScale;
			}
		}

		//Summary:
		//    Sets the line width for this drawable.
		public override Autodesk.AutoCAD.DatabaseServices.LineWeight LineWeight 
		{
			set
			{
				// Only a changed lineweight is recorded.
				if (_lineWeight != value)
				{
					_lineWeight = value;
					_ingredients.Append(_lineWeight);
				}
			}
			get
			{
				return _lineWeight;
			}
		}


		//Summary:
		//    Returns or sets a Mapper-object containing information about how textures of
		//    this drawable is to be mapped onto the drawable. The default value is new Mapper()
		public override Autodesk.AutoCAD.GraphicsInterface.Mapper Mapper 
		{
			set
			{
				_texMapper = value;
			}
			get
			{
				return _texMapper;
			}
		}

		//Summary:
		//    Returns or sets the material for this drawable.
		public override Autodesk.AutoCAD.DatabaseServices.ObjectId Material 
		{
			set
			{
				_sourceMaterialId = value;
			}

			get
			{
				return _sourceMaterialId;
			}
		}

		//Summary:
		//    Returns or sets the plot style for this drawable.
		public override Autodesk.AutoCAD.DatabaseServices.PlotStyleDescriptor PlotStyleDescriptor 
		{
			set
			{
				// A by-id descriptor is recorded by its dictionary name; any other type (for
				// example ByLayer or ByBlock) is recorded by the type alone, since it has no name
				// to look up.
				if (_sourcePlotStyle != value)
				{
					_sourcePlotStyle = value;
					if (_sourcePlotStyle.Type == PlotStyleNameType.PlotStyleNameById)
					{
						string plotStyleName = PlotStyleName;
						if (plotStyleName.Length > 0)
						{
							_ingredients.AppendPlotStyle(plotStyleName);
						}
					}
					else
					{
						_ingredients.AppendPlotStyle(_sourcePlotStyle.Type);
					}
				}
			}
			get
			{
				return _sourcePlotStyle;
			}
		}
		//Summary:
		//    Controls whether this Drawable object is sectionable (i.e. if this
		//    Drawable should be cut by the section plane of a section).
		public override bool Sectionable
		{
			set
			{
				_sectionable = value;
			}
			get
			{
				return _sectionable;
			}
		}
		//Summary:
		//   Controls whether or not this Drawable object will be displayed when not in
		//   either the first draw pass or in a section intercept pass. This property needs
		//   to be TRUE for group entities to display properly. The default is TRUE.
		public override bool SelectionOnlyGeometry
		{
			set
			{
				_sectionOnlyGeometry = value;
			}
			get
			{
				return _sectionOnlyGeometry;
			}
		}


		//Summary:
		//    Returns and sets whether or not the drawable should receive or cast shadows.
		public override Autodesk.AutoCAD.GraphicsInterface.ShadowFlags ShadowFlags 
		{
			set
			{
				_shadowFlags = value;
			}
			get
			{
				return _shadowFlags;
			}
		}

		//Summary:
		//    Returns or sets the fill for this Drawable.
		public override Autodesk.AutoCAD.GraphicsInterface.Fill Fill 
		{
			set
			{
				_fill = value;
			}
			get
			{
				return _fill;
			}
		}


		//Summary:
		//    Returns or sets the Thickness to draw for the Drawable.
		public override double Thickness 
		{
			set
			{
				_thickness = value;
			}
			get
			{
				return _thickness;
			}
		}

		//Summary:
		//    Returns or sets the true color of the Drawable.
		public override Autodesk.AutoCAD.Colors.EntityColor TrueColor 
		{
			set
			{
				// Setting the true colour also updates the ACI, so Color reads back the index of
				// the EntityColor rather than the last value set through Color.
				if (!_trueColor.Equals(value))
				{
					_trueColor = value;
					_aciColor = _trueColor.ColorIndex;
					_ingredients.Append(_trueColor);
				}
			}
			get
			{
				return _trueColor;
			}
		}

		//Summary:
		//    Returns or sets the transparency for this drawable.
		public override Autodesk.AutoCAD.Colors.Transparency Transparency 
		{
			set
			{
				_transparency = value;
			}

			get
			{
				return _transparency;
			}
		}

		//Summary:
		//    Returns or sets the visual style for this drawable.
		public override Autodesk.AutoCAD.DatabaseServices.ObjectId VisualStyle 
		{
			set
			{
				_sourceVisualStyleId = value;
			}

			get
			{
				return _sourceVisualStyleId;
			}
		}

		//Summary:
		//    Sets the selection marker for the next entity that is drawn. This
		//    implementation ignores it.
		public override void SetSelectionMarker(nint markerId)
		{
			// Selection markers, lights and layer flags do not affect the exported ingredients, so
			// these calls do nothing.
			return;
		}

		//Summary:
		//    Add the LightId to the list of currently active lights. This implementation
		//    ignores it.
		
		public override void AddLight(ObjectId lightId)
		{
			return;
		}

		protected override void SetLayerFlags(LayerFlags flags)
		{
			return;
		}

		//Summary:
		//    Gets or sets the drawable object’s Linetype. Always a solid-line pattern.
		public override Autodesk.AutoCAD.GraphicsInterface.Linetype LinePattern
		{
			set
			{
				return;
			}

			get
			{
				// Always reports a solid pattern; the recorded linetype comes from the LineType
				// id, not from this property.
				return Linetype.Solid;
			}
		}

		//Summary:
		//    Queries highlight properties. This member function queries highlight properties
		//    by specifying the property type. The highlight properties queried are all
		//    geometry dependent properties and are queried based on the type of geometry
		//    being drawn at any given instant during the draw process. This function
		//    is used by the visual styles to set the properties on the attribute stack.
		public override object GetHighlightProperty(HighlightProperty propertyType)
		{
			// Returns a new empty object, not null, for any highlight query.
			return new object();
		}

		//Summary:
		//    Sets highlight properties. This member function sets highlight properties by
		//    specifying the property type. The highlight properties set are all geometry dependent
		//    properties and are set based on the type of geometry being drawn at any given instant
		//    during the draw process. This function is used by the visual styles to set the
		//    properties on the attribute stack.
		public override void SetHighlightProperty(HighlightProperty propertyType, object value)
		{
			return;
		}

		public override SelectionFlags SelectionFlags
		{
			set
			{
				return;
			}

			get
			{
				return default(SelectionFlags);
			}
		}

		/// <summary>
		/// Fields are assigned directly here rather than through the setters, so no change checks
		/// run and each property is recorded exactly once below, in this order: layer, linetype,
		/// lineweight, colour, plot style, scale.
		/// </summary>
		public override void SetupForEntity(Entity entity)
		{
			_sourceLayerId = entity.LayerId;
			_sourceLinetypeId = entity.LinetypeId;
			this._aciColor = (short)entity.ColorIndex;
			this._trueColor = entity.EntityColor;
			this._linetypeScale = entity.LinetypeScale;
			this._sourcePlotStyle = entity.PlotStyleNameId;
			this._lineWeight = entity.LineWeight;
			this._sourceMaterialId = entity.MaterialId;
			this._texMapper = entity.MaterialMapper;
			// Shadow flags are rebuilt from zero so no flags from the previous entity or from
			// Initialize carry over.
			this._shadowFlags = 0;

			if (!entity.CastShadows)
			{
				ShadowFlags flags = this._shadowFlags | ShadowFlags.ShadowsDoesNotCast;
				this._shadowFlags = flags;
			}
			if (!entity.ReceiveShadows)
			{
				ShadowFlags flags = this._shadowFlags | ShadowFlags.ShadowsDoesNotReceive;
				this._shadowFlags = flags;
			}

			string layerName = LayerName;
			if (layerName.Length > 0)
			{
				_ingredients.Append(layerName, ObjectIngredient.IngType.Layer);
			}

			string lineTypeName = LineTypeName;
			if (lineTypeName.Length > 0)
			{
				_ingredients.Append(lineTypeName, ObjectIngredient.IngType.Linetype);
			}

			_ingredients.Append(_lineWeight);
			_ingredients.Append(_trueColor);
			// The plot style is recorded only when the database's PlotStyleMode is false, whereas
			// the PlotStyleDescriptor setter records it whatever the mode.
			if (entity.Database != null && entity.Database.PlotStyleMode == false)
			{
				if (_sourcePlotStyle.Type == PlotStyleNameType.PlotStyleNameById)
				{
					string plotStyleName = PlotStyleName;
					if (plotStyleName.Length > 0)
					{
						_ingredients.AppendPlotStyle(plotStyleName);
					}
				}
				else
				{
					_ingredients.AppendPlotStyle(_sourcePlotStyle.Type);
				}
			}
			_ingredients.Append(_linetypeScale, ObjectIngredient.IngType.LinetypeScale);
		}

		/// <summary> Initializes the DrawableTraits object as defaults.</summary>
		public void Initialize()
		{
			// ACI 7 is the starting colour; _trueColor at 508 is derived from it, so the two
			// always start in step.
			_aciColor = 7;
			_drawFlags = 0;
			_fillType = FillType.FillNever;
			_sourceLayerId = new ObjectId();
			_sourceLinetypeId = new ObjectId();
			_linetypeScale = 1.0;
			_lineWeight = LineWeight.ByLineWeightDefault;
			_texMapper = new Mapper();
			_sourceMaterialId = new ObjectId();
			_sourcePlotStyle = new PlotStyleDescriptor();
			_sectionable = true;
			_sectionOnlyGeometry = true;
			// By default a drawable neither casts nor receives shadows until SetupForEntity reads
			// the entity's settings.
			_shadowFlags = ShadowFlags.ShadowsDoesNotCast | ShadowFlags.ShadowsDoesNotReceive;
			_thickness = 0.0;
			_trueColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(ColorMethod.ByAci, _aciColor).EntityColor;
			_transparency = new Transparency();
			_sourceVisualStyleId = new ObjectId();
		}

		public string LayerName
		{
			get
			{
				string name = "";
				// Returns an empty string when the id is invalid or has no database; callers treat
				// an empty string as "nothing to record".
				if (_sourceLayerId.IsValid && _sourceLayerId.Database != null)
				{
					using (Transaction transaction = _sourceLayerId.Database.TransactionManager.StartTransaction())
					{
						if (_sourceLayerId.GetObject(OpenMode.ForRead) is LayerTableRecord @object)
						{
							name = @object.Name;
						}

						transaction.Commit();
					}
				}
				return name;
			}
		}

		public string LineTypeName
		{
			get
			{
				string name = "";
				if (_sourceLinetypeId.IsValid && _sourceLinetypeId.Database != null)
				{
					using (Transaction transaction = _sourceLinetypeId.Database.TransactionManager.StartTransaction())
					{
						if (_sourceLinetypeId.GetObject(OpenMode.ForRead) is LinetypeTableRecord @object)
						{

							name = @object.Name;
						}

						transaction.Commit();
					}
				}
				return name;
			}
		}

		public string MaterialName
		{
			get
			{
				string name = "";
				// Unlike LayerName and LineTypeName, there is no validity or database check, so a
				// null material id makes this throw.
				using (Transaction transaction = _sourceMaterialId.Database.TransactionManager.StartTransaction())
				{
					if (_sourceMaterialId.GetObject(OpenMode.ForRead) is Autodesk.AutoCAD.DatabaseServices.Material @object)
					{
						name = @object.Name;
					}

					transaction.Commit();
				}
				return name;
			}
		}

		public string PlotStyleName
		{
			get
			{
				string name = "";
				if (!_sourcePlotStyle.Id.IsNull)
				{
					if (_sourcePlotStyle.Id.Database != null)
					{
						// The id is redirected before the lookup, so the name comes from the
						// dictionary of the database the redirected id belongs to.
						ObjectId objectId = _sourcePlotStyle.Id.ConvertToRedirectedId();
						Autodesk.AutoCAD.DatabaseServices.Database database = objectId.Database;
						using (Transaction transaction = database.TransactionManager.StartTransaction())
						{
							if (database.PlotStyleNameDictionaryId.GetObject(OpenMode.ForRead) is DBDictionary @object)
							{
								name = @object.NameAt(objectId);
							}

							transaction.Commit();
						}
					}
				}
				return name;
			}
		}

		public string VisualStyleName
		{
			get
			{
				string name = "";
				// No null check here: a visual style id with no database makes this throw.
				Autodesk.AutoCAD.DatabaseServices.Database database = _sourceVisualStyleId.Database;
				using (Transaction transaction = database.TransactionManager.StartTransaction())
				{
					if (database.VisualStyleDictionaryId.GetObject(OpenMode.ForRead) is DBDictionary @object)
					{
						name = @object.NameAt(_sourceVisualStyleId);
					}

					transaction.Commit();
				}
				return name;
			}
		}
	}
}
