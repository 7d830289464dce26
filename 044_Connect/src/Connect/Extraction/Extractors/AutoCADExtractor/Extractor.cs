/*
 * Wraps an ACADIndexer so that a DWG or DWT drawing can be read three ways: its drawing-level
 * properties, its per-object deep-index records and its plain text contents. The results are
 * turned into FileData, DeepIndexObjectData arrays and string arrays. Callers first call
 * OpenDwgFile, which creates the indexer kept in m_Indexer. GetFileData, GetDeepIndexObjectData
 * and GetFullContents then each run IndexFile on that indexer with a different option, and
 * CloseDwgFile releases and clears it. File-level and deep conversions both send ordinary
 * properties through ConvertToProperty, which flattens table values into one property per non-null
 * cell. GetFileExtensionConfigs reports the handled extensions and their advertised object types
 * from a lookup built on first use.
 */
namespace Connect.Extraction.Extractors.AutoCADExtractor
{
  using Autodesk.AutoCAD.DwgIndx;
  using Autodesk.AutoCAD.Runtime;
  using System;
  using System.Collections.Generic;
  using System.Drawing;
  using System.IO;

  /// <summary>
  /// Extractor for AutoCAD DWG, DWT files
  /// </summary>
  public class Extractor
  {
    /// <summary>
    /// Indexer for the currently open drawing; it is null before OpenDwgFile and after
    /// CloseDwgFile, and that is the state the null checks in the indexing methods test.
    /// </summary>
    private ACADIndexer m_Indexer;

    /// <summary>
    /// Extension-to-config lookup that stays null until the first GetFileExtensionConfigs call
    /// fills it with the "DWG" and "DWT" entries.
    /// </summary>
    private Dictionary<string, FileExtensionConfig> m_fileTypeConfigsByExtension;
    /// <summary>
    /// Moniker of the drawing thumbnail; ConvertToFileData matches it with ordinal, case-sensitive
    /// string equality and turns the match into FileData thumbnail bytes rather than a property.
    /// </summary>
    private string FILE_THUMBNAIL_MONIKER = Util.BuildMonikerString(PropertyDefConstants.SUMMARYINFO_PROPERTYSETID, PropertyDefConstants.SUMMARYINFO_THUMBNAIL_PROPID, PropertyDefConstants.PROPERTYDATATYPE_IMAGE);
    /// <summary>
    /// Monikers for the provider name, create date, file size and last-write entries;
    /// ConvertToFileData leaves out any property whose moniker matches one of these exactly, so
    /// they never reach FileData.Properties.
    /// </summary>
    private List<string> m_filePropertyMonikersToIgnore = new List<string>()
                                                          {
                                                            Util.BuildMonikerString(PropertyDefConstants.PROPERTYPROVIDER_PROPERTYSETID, PropertyDefConstants.PROPERTYPROVIDER_NAME_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR),
                                                            Util.BuildMonikerString(PropertyDefConstants.PROPERTYPROVIDER_PROPERTYSETID, PropertyDefConstants.PROPERTYPROVIDER_CREATEDATE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_DATETIME),
                                                            Util.BuildMonikerString(PropertyDefConstants.PROPERTYPROVIDER_PROPERTYSETID, PropertyDefConstants.PROPERTYPROVIDER_FILESIZE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_INT),
                                                            Util.BuildMonikerString(PropertyDefConstants.PROPERTYPROVIDER_PROPERTYSETID, PropertyDefConstants.PROPERTYPROVIDER_LASTWRITE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_DATETIME)
                                                          };
    public Extractor()
    { }

    #region Generic methods

    /// <summary>
    /// Initialize the extractor
    /// </summary>
    /// <param name="initializationData">extractor-specific initialization data</param>
    public void Initialize(string initializationData)
    { }

    /// <summary>
    /// Terminate the extractor
    /// </summary>
    public static void Terminate()
    {
    }
    #endregion Generic methods

    /// <summary>
    /// Open the DWG file at the specified path
    /// </summary>
    /// <param name="dwgPath">path to the DWG file</param>
    /// <returns>true if document was opened, false otherwise</returns>
    public bool OpenDwgFile(string dwgPath)
    {
      // Every open replaces m_Indexer with a new indexer; the previously held one is not closed
      // here, so CloseDwgFile belongs before opening another drawing.
      m_Indexer = new ACADIndexer();
      // The result is whatever the indexer reports, and m_Indexer stays assigned even when this
      // returns false, so the indexing methods will still run against it.
      return m_Indexer.OpenDwgFile(dwgPath);
    }

    /// <summary>
    /// Close the DWG file
    /// </summary>
    public void CloseDwgFile()
    {
      // Needs a prior OpenDwgFile; with m_Indexer null this line throws NullReferenceException.
      m_Indexer.CloseDwgFile();
      // Clearing the field makes later GetFileData and GetDeepIndexObjectData calls return empty
      // results instead of using a closed indexer.
      m_Indexer = null;
    }

    #region Indexing methods

    /// <summary>
    /// Get the file-level data of the open drawing
    /// </summary>
    /// <param name="filePath">path to the file being indexed.</param>
    /// <returns>a FileData object containing the complete file-level
    /// property payload, or an empty FileData if no drawing is open</returns>
    public FileData GetFileData(string filePath)
    {
      // With no drawing open, an empty FileData comes back, with no path, thumbnail or properties
      // set, rather than an exception.
      if (m_Indexer == null)
      {
        return new FileData();
      }

      // Starts as null; IndexFile assigns it through the out parameter, and a null result is
      // treated as success below.
      IndexStatus status = null;
      // FileProperties asks only for drawing-level properties; the returned list is used only
      // after the status check passes.
      List<IndexObjectProperty> indexProps = m_Indexer.IndexFile(filePath, ACADIndexer.ACADIndexerOptions.FileProperties, out status);

      // Only the FAIL state throws, and a null status counts as success.
      if (status != null && status.Status == IndexStatus.IndexStatusCode.Failed)
      {
        // When the indexer recorded an exception, the first one becomes the inner exception so its
        // details reach the caller; otherwise a plain Exception naming the file is thrown.
        if (status.Exceptions.Count > 0 && status.Exceptions[0] != null)
        {
          throw new System.ApplicationException(string.Format(Resources.ErrorWhileIndexingFile, filePath),
                                                status.Exceptions[0]);
        }
        else
        {
          throw new System.Exception(String.Format("File Data extraction failed for '{0}'", filePath));
        }
      }

      // Conversion runs only on a non-failed status; it separates the thumbnail, filters the
      // ignored monikers and expands tables.
      return ConvertToFileData(filePath, indexProps);
    }

    /// <summary>
    /// Convert from the AutoCAD SDK data types into our standard data
    /// types for transmission/serialization.
    /// </summary>
    private FileData ConvertToFileData(string filePath, List<IndexObjectProperty> props)
    {
      // Collects the properties that end up in FileData; a single table-typed entry can add many
      // items here through ConvertToProperty.
      List<global::Autodesk.AutoCAD.DwgIndx.Property> properties = new List<global::Autodesk.AutoCAD.DwgIndx.Property>();
      // Stays null when no property has the thumbnail moniker; if several do, the last one
      // processed wins.
      byte[] thumbnail = null;

      foreach (IndexObjectProperty objectProp in props)
      {
        // The thumbnail test comes first, so the thumbnail is never also emitted as an ordinary
        // property, even if its moniker were in the ignore list.
        if (objectProp.Moniker == FILE_THUMBNAIL_MONIKER)
        {
          // The value is cast to Bitmap, so a non-Bitmap value throws InvalidCastException; a null
          // value passes the cast unchanged into Utility.ExtractBitmap.
          thumbnail = Utility.ExtractBitmap((Bitmap)objectProp.Value);
        }
        else if (!m_filePropertyMonikersToIgnore.Contains(objectProp.Moniker)) // This is not required but the formatting of the propertiy values, specifically dates may not be required in all cases.
        {
          // Anything not filtered goes through ConvertToProperty; for example, a table with 2 rows
          // and 3 non-null cells per row adds 6 properties.
          ConvertToProperty(properties, objectProp);
        }
      }

      // Convert the SDK propeties into our own payload properties
      List<global::Autodesk.AutoCAD.DwgIndx.Property> convertedProps = new List<global::Autodesk.AutoCAD.DwgIndx.Property>();

      // Copies every indexer property one-to-one, with values passed through as they are.
      foreach (IndexObjectProperty prop in props)
      {
        global::Autodesk.AutoCAD.DwgIndx.Property newProp = new global::Autodesk.AutoCAD.DwgIndx.Property();

        newProp.DisplayName = prop.DisplayName;
        newProp.Units = prop.Units;
        newProp.Category = prop.Category;
        newProp.Weight = prop.Weight;
        newProp.Moniker = prop.Moniker;
        newProp.Value = prop.Value;
        newProp.Hidden = prop.Hidden;
        newProp.PropProperties = prop.PropProperties;

        convertedProps.Add(newProp);
      }

      // The returned FileData carries the filtered, table-expanded list from the first loop, with
      // the thumbnail held apart from Properties.
      return new FileData()
      {
        Path = filePath,
        Thumbnail = thumbnail,
        Properties = properties.ToArray()
      };
    }

    /// <summary>
    /// Convert from the SDK property representation to the extractor's
    /// property representation.
    /// </summary>
    private void ConvertToProperty(List<global::Autodesk.AutoCAD.DwgIndx.Property> properties,
                                   IndexObjectProperty objectProp)
    {
      // Special handling for tabular data types - generate one row of data per table row
      if (objectProp.Type == IndexObjectPropertyType.INDEXOBJECTPROPERTYTYPE_TABLE)
      {
        // The cast relies on the indexer storing an IndexTable for table-typed properties; a null
        // value passes the cast and is caught by the early return below.
        IndexTable theTable = (IndexTable)objectProp.Value;

        // A null table or one with zero rows adds nothing to the list, not even a placeholder
        // property.
        if (null == theTable || theTable.Rows == 0) return; // No point indexing empty tables

        // The property's display name prefixes every cell name; when it is null or empty, the
        // column name is used on its own.
        string tableName = objectProp.DisplayName;
        for (uint rowIndex = 0; rowIndex < theTable.Rows; rowIndex++)
        {
          for (uint columnIndex = 0; columnIndex < theTable.Columns; columnIndex++)
          {
            // Cells are read row by row, so the output order is row 0 columns 0..n, then row 1,
            // and so on.
            object cellValue = theTable.get_Cell(rowIndex, columnIndex);
            // Null cells are skipped, so a row with gaps yields fewer properties than the table
            // has columns.
            if (cellValue == null) continue; // skip null columns

            // Build a descriptive column name for use when searching
            IndexColumn columnDef = theTable.get_Column(columnIndex);
            // Example: table "Parts" and column "Qty" give "Parts.Qty"; with no table name the
            // result is just "Qty".
            var columnName = string.IsNullOrEmpty(tableName) ? columnDef.ColumnName : tableName + "." + columnDef.ColumnName;
            // The zero-based row number keeps names distinct across rows, for example
            // "Parts.Qty.Row.0" and "Parts.Qty.Row.1".
            columnName = columnName + ".Row." + rowIndex.ToString();

            // Store the prop
            Property newProp = new Property()
            {
              Moniker = objectProp.Moniker,
              DisplayName = columnName,
              Category = objectProp.Category,
              Weight = objectProp.Weight,
              Value = cellValue,
              Units = cellValue is double ? objectProp.Units : "",
              Hidden = objectProp.Hidden,
              PropProperties = columnDef.PropProperties
            };

            // Each cell property keeps the table's moniker, category, weight and hidden flag but
            // takes PropProperties from its column. Only double cell values inherit the table's
            // units; every other cell type gets an empty string.
            properties.Add(newProp);
          }
        }
      }
      else // Otherwise handle non-tabular properties normally
      {
        // A non-table property maps field for field to exactly one Property, with the value passed
        // through unchanged.
        Property newProp = new Property()
        {
          Moniker = objectProp.Moniker,
          DisplayName = objectProp.DisplayName,
          Units = objectProp.Units,
          Category = objectProp.Category,
          Weight = objectProp.Weight,
          Value = objectProp.Value,
          Hidden = objectProp.Hidden,
          PropProperties = objectProp.PropProperties
        };
        properties.Add(newProp);
      }
    }


    /// <summary>
    /// GetDeepIndexObjectData
    /// </summary>
    /// <param name="filePath">path to the file being indexed.</param>
    /// <param name="typesToInclude">the deep index object types to include</param>
    /// <returns>a list of deep indexing payload objects</returns>
    public DeepIndexObjectData[] GetDeepIndexObjectData(string filePath, DeepIndexObjectType[] typesToInclude)
    {
      // Returns an empty array, not null, when no drawing is open.
      if (m_Indexer == null)
      {
        return new DeepIndexObjectData[0];
      }

      // Assigned by IndexFile; null is treated as success by the check below.
      IndexStatus status = null;
      // DeepIndex returns properties for many drawing objects in one flat list, and
      // ConvertToDeepIndexObjectDatas regroups them by Id.
      List<IndexObjectProperty> indexProps = m_Indexer.IndexFile(filePath, ACADIndexer.ACADIndexerOptions.DeepIndex, out status);

      // Same failure rule as GetFileData: only the Failed state throws, wrapping the first
      // recorded exception when there is one.
      if (status != null && status.Status == IndexStatus.IndexStatusCode.Failed)
      {
        if (status.Exceptions.Count > 0 && status.Exceptions[0] != null)
        {
          throw new ApplicationException(String.Format(Resources.ErrorWhileIndexingFile, filePath), status.Exceptions[0]);
        }
        else
        {
          throw new System.Exception(String.Format("Deep Index Object extraction failed for '{0}'", filePath));
        }
      }

      return ConvertToDeepIndexObjectDatas(indexProps);
    }

    /// <summary>
    /// Convert from DwgIndx objects to something serializable/transferrable.
    /// </summary>
    private DeepIndexObjectData[] ConvertToDeepIndexObjectDatas(List<IndexObjectProperty> props)
    {
      // Gather up prop lists by referenced SourceEntityId
      Dictionary<string, List<IndexObjectProperty>> propertyListsById = new Dictionary<string, List<IndexObjectProperty>>();
      // Groups the flat list so that each entry holds the properties of a single object.
      foreach (IndexObjectProperty prop in props)
      {
        // The first sighting of an Id creates its list and later properties with the same Id
        // append to it. Each list therefore keeps indexer order and is never empty. A null Id
        // makes the Dictionary throw ArgumentNullException.
        if (!propertyListsById.ContainsKey(prop.Id))
        {
          propertyListsById.Add(prop.Id, new List<IndexObjectProperty>());
        }
        propertyListsById[prop.Id].Add(prop);
      }

      // For each referenced entity, create a deep property data entry
      List<DeepIndexObjectData> deepPropertyDatas = new List<DeepIndexObjectData>();
      // Produces one DeepIndexObjectData per distinct Id; for example, 10 properties spread over 3
      // Ids give 3 entries, in Dictionary enumeration order.
      foreach (List<IndexObjectProperty> propList in propertyListsById.Values)
      {
        deepPropertyDatas.Add(ConvertToDeepIndexObjectData(propList));
      }

      return deepPropertyDatas.ToArray();
    }


    /// <summary>
    /// These monikers mark deep-index properties that ConvertToDeepIndexObjectData moves into
    /// dedicated DeepIndexObjectData fields instead of the generic property list; all are built
    /// from the deep-index property set id.
    /// </summary>
    public static string NAME_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_NAME_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string PARENT_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_PARENT_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string ACDBHANDLE_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_ACDBHANDLE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string SUBCLASS_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_SUBCLASS_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string SUBCLASSDISPLAY_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_SUBCLASSDISPLAY_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string DEEPINDEX_THUMBNAIL_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_THUMBNAIL_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_IMAGE);
    public static string TEXTCONTENT_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_TEXTCONTENT_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string CONTENTLANGUAGE_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_CONTENTLANGUAGE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR);
    public static string DBOLDIDPTR_MONIKER = Util.BuildMonikerString(PropertyDefConstants.DEEPINDEX_PROPERTYSETID, PropertyDefConstants.DEEPINDEX_DBOLDIDPTR_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_INT);

    /// <summary>
    /// Convert the specified list of properties to a DeepIndexObjectData object.
    /// </summary>
    private DeepIndexObjectData ConvertToDeepIndexObjectData(List<IndexObjectProperty> objProps)
    {
      // objProps is never empty when it comes from ConvertToDeepIndexObjectDatas, and every entry
      // shares this Id, so the first entry stands for the group.
      string id = objProps[0].Id;

      // These defaults survive when the matching property is absent: empty strings, IntPtr.Zero
      // for the pointer and "enu" for the content language.
      string objectTypeSystemName = string.Empty;
      string objectTypeSystemDisplayName = string.Empty;
      IntPtr dbOldIdPtrRaw = IntPtr.Zero;
      string name = string.Empty;
      string applicationData = string.Empty;
      string parentId = string.Empty;
      string textContent = string.Empty;
      string contentLanguage = "enu";

      // Receives every property that matches none of the special monikers, with tables expanded as
      // in the file-level path.
      List<Autodesk.AutoCAD.DwgIndx.Property> properties = new List<Autodesk.AutoCAD.DwgIndx.Property>();
      byte[] thumbnail = null;

      // Moniker matching here ignores case, unlike the exact match in ConvertToFileData. If a
      // moniker repeats within one object, the later value overwrites the earlier one.
      foreach (IndexObjectProperty objProp in objProps)
      {
        if (string.Compare(objProp.Moniker, NAME_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          // Each special field takes Value.ToString(), so a null value on a matched moniker throws
          // NullReferenceException.
          name = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, PARENT_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          parentId = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, ACDBHANDLE_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          // The AcDb handle property is what fills ApplicationData in the result.
          applicationData = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, TEXTCONTENT_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          textContent = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, CONTENTLANGUAGE_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          contentLanguage = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, SUBCLASS_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          objectTypeSystemName = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, SUBCLASSDISPLAY_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          objectTypeSystemDisplayName = objProp.Value.ToString();
        }
        else if (string.Compare(objProp.Moniker, DEEPINDEX_THUMBNAIL_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          // Same cast rule as the file-level thumbnail: a non-Bitmap value throws
          // InvalidCastException.
          thumbnail = Utility.ExtractBitmap((Bitmap)objProp.Value);
        }
        else if (string.Compare(objProp.Moniker, DBOLDIDPTR_MONIKER, StringComparison.OrdinalIgnoreCase) == 0)
        {
          // Convert.ToInt64 accepts numeric or numeric-string values. In a 32-bit process, the
          // explicit IntPtr conversion throws OverflowException for values outside the Int32
          // range.
          dbOldIdPtrRaw = (IntPtr)Convert.ToInt64(objProp.Value);
        }
        else
        {
          // Every unmatched property, including table-typed ones, is added to the object's generic
          // property list.
          ConvertToProperty(properties, objProp);
        }
      }

      return new DeepIndexObjectData()
      {
        Id = id,
        ParentId = parentId,
        TextContent = textContent,
        Name = name,
        ApplicationData = applicationData,
        ContentLanguage = contentLanguage,
        Thumbnail = thumbnail,
        Properties = properties.ToArray(),
        ObjectTypeSystemName = objectTypeSystemName,
        ObjectTypeSystemDisplayName = objectTypeSystemDisplayName,
        DbOldIdPtr = dbOldIdPtrRaw
      };
    }

    /// <summary>
    /// Builds a Bitmap by decoding the given encoded image bytes read through a MemoryStream.
    /// </summary>
    private Bitmap GetBitmapFromPropertyValue(byte[] propertyValueAsByteArray)
    {
      using (MemoryStream ms = new MemoryStream(propertyValueAsByteArray))
      {
        return new Bitmap(ms);
      }
    }

    /// <summary>
    /// Get the full text contents of the open drawing
    /// </summary>
    /// <param name="filePath">path to the file being indexed.</param>
    /// <returns>an array of strings marking the contents found in the specified file.</returns>
    public string[] GetFullContents(string filePath)
    {
      IndexStatus status = null;
      // FullContents mode; each returned property contributes exactly one string to the result.
      List<IndexObjectProperty> indexProps = m_Indexer.IndexFile(filePath, ACADIndexer.ACADIndexerOptions.FullContents, out status);

      // Same failure rule as the other indexing calls: a null status counts as success and only
      // Failed throws.
      if (status != null && status.Status == IndexStatus.IndexStatusCode.Failed)
      {
        if (status.Exceptions.Count > 0 && status.Exceptions[0] != null)
        {
          throw new ApplicationException(String.Format(Resources.ErrorWhileIndexingFile, filePath), status.Exceptions[0]);
        }
        else
        {
          throw new System.Exception(String.Format("Full Contents extraction failed for '{0}'", filePath));
        }
      }

      List<string> fullContents = new List<string>();
      foreach (IndexObjectProperty prop in indexProps)
      {
        // Values are turned into text with ToString in indexer order, with no filtering or removal
        // of duplicates; a null value throws NullReferenceException.
        fullContents.Add(prop.Value.ToString());
      }
      return fullContents.ToArray();
    }

    /// <summary>
    /// Category Name
    /// </summary>
    private static string categoryName = Resources.CategoryName;

    /// <summary>
    /// Each TYPE_ field describes one deep-index object kind by its SystemName, resource friendly
    /// name, shared category and whether it contains other objects. Only the kinds listed in
    /// m_supportedObjectTypes are advertised through GetFileExtensionConfigs.
    /// </summary>
    private static DeepIndexObjectType TYPE_DIMENSION = new DeepIndexObjectType()
    {
      SystemName = "acdbdimension",
      FriendlyName = Resources.DeepIndexObjectType_Dimension,
      CategoryName = categoryName,
      IsContainer = false
    };

    /// <summary>
    /// Block definitions are flagged as containers, since other objects belong to them.
    /// </summary>
    private static DeepIndexObjectType TYPE_BLOCKDEF = new DeepIndexObjectType()
    {
      SystemName = "acdbblocktablerecord",
      FriendlyName = Resources.DeepIndexObjectType_BlockDefinition,
      CategoryName = categoryName,
      IsContainer = true
    };

    /// <summary>
    /// The external-reference variant of a block definition, told apart by the "_xref" suffix on
    /// its SystemName.
    /// </summary>
    private static DeepIndexObjectType TYPE_BLOCKDEF_XREF = new DeepIndexObjectType()
    {
      SystemName = "acdbblocktablerecord_xref",
      FriendlyName = Resources.DeepIndexObjectType_BlockDefinitionXref,
      CategoryName = categoryName,
      IsContainer = true
    };

    /// <summary>
    /// Block references are also containers, matching the definitions they point to.
    /// </summary>
    private static DeepIndexObjectType TYPE_BLOCKREF = new DeepIndexObjectType()
    {
      SystemName = "acdbblockreference",
      FriendlyName = Resources.DeepIndexObjectType_BlockReference,
      CategoryName = categoryName,
      IsContainer = true
    };

    private static DeepIndexObjectType TYPE_MLEADER = new DeepIndexObjectType()
    {
      SystemName = "acdbmleader",
      FriendlyName = Resources.DeepIndexObjectType_MLeader,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_FEATURECONTROLFRAME = new DeepIndexObjectType()
    {
      SystemName = "acdbfcf",
      FriendlyName = Resources.DeepIndexObjectType_FeatureControlFrame,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_TEXT = new DeepIndexObjectType()
    {
      SystemName = "acdbtext",
      FriendlyName = Resources.DeepIndexObjectType_Text,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_HATCH = new DeepIndexObjectType()
    {
      SystemName = "acdbhatch",
      FriendlyName = Resources.DeepIndexObjectType_Text,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_TABLE = new DeepIndexObjectType()
    {
      SystemName = "acdbtable",
      FriendlyName = Resources.DeepIndexObjectType_Text,
      CategoryName = categoryName,
      IsContainer = true
    };

    private static DeepIndexObjectType TYPE_ASSOCNETWORK = new DeepIndexObjectType()
    {
      SystemName = "acdbassocNetwork",
      FriendlyName = Resources.DeepIndexObjectType_Text,
      CategoryName = categoryName,
      IsContainer = true
    };

    private static DeepIndexObjectType TYPE_ASSOCVARIABLE = new DeepIndexObjectType()
    {
      SystemName = "acdbassocvariable",
      FriendlyName = Resources.DeepIndexObjectType_Text,
      CategoryName = categoryName,
      IsContainer = true
    };

    /// <summary>
    /// Attributes are not containers; each one stands alone as a deep-index object.
    /// </summary>
    private static DeepIndexObjectType TYPE_ATTRIBUTEREF = new DeepIndexObjectType()
    {
      SystemName = "acdbattribute",
      FriendlyName = Resources.DeepIndexObjectType_Attribute,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_LINETYPE = new DeepIndexObjectType()
    {
      SystemName = "acdblinetypetablerecord",
      FriendlyName = Resources.DeepIndexObjectType_LineType,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_LAYER = new DeepIndexObjectType()
    {
      SystemName = "acdblayertablerecord",
      FriendlyName = Resources.DeepIndexObjectType_Layer,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_DIMSTYLE = new DeepIndexObjectType()
    {
      SystemName = "acdbdimstyletablerecord",
      FriendlyName = Resources.DeepIndexObjectType_DimStyle,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_TEXTSTYLE = new DeepIndexObjectType()
    {
      SystemName = "acdbtextstyletablerecord",
      FriendlyName = Resources.DeepIndexObjectType_TextStyle,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_VIEW = new DeepIndexObjectType()
    {
      SystemName = "acdbviewtablerecord",
      FriendlyName = Resources.DeepIndexObjectType_View,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_VISUALSTYLE = new DeepIndexObjectType()
    {
      SystemName = "acdbvisualstyle",
      FriendlyName = Resources.DeepIndexObjectType_VisualStyle,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_TABLESTYLE = new DeepIndexObjectType()
    {
      SystemName = "acdbtablestyle",
      FriendlyName = Resources.DeepIndexObjectType_TableStyle,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_MLINESTYLE = new DeepIndexObjectType()
    {
      SystemName = "acdbmlinestyle",
      FriendlyName = Resources.DeepIndexObjectType_LineStyle,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_MLEADERSTYLE = new DeepIndexObjectType()
    {
      SystemName = "acdbmleaderstyle",
      FriendlyName = Resources.DeepIndexObjectType_MLeaderStyle,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_MATERIAL = new DeepIndexObjectType()
    {
      SystemName = "acdbmaterial",
      FriendlyName = Resources.DeepIndexObjectType_Material,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_MTEXT = new DeepIndexObjectType()
    {
      SystemName = "acdbmtext",
      FriendlyName = Resources.DeepIndexObjectType_MText,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_LAYOUT = new DeepIndexObjectType()
    {
      SystemName = "acdblayout",
      FriendlyName = Resources.DeepIndexObjectType_Layout,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_PLOTSETTINGS = new DeepIndexObjectType()
    {
      SystemName = "acdbplotsettings",
      FriendlyName = Resources.DeepIndexObjectType_PlotSettings,
      CategoryName = categoryName,
      IsContainer = false
    };

    private static DeepIndexObjectType TYPE_RASTERIMAGEDEF = new DeepIndexObjectType()
    {
      SystemName = "acdbrasterimagedef",
      FriendlyName = Resources.DeepIndexObjectType_RasterImageDef,
      CategoryName = categoryName,
      IsContainer = true
    };

    private static DeepIndexObjectType TYPE_UNDERLAYDEFINITION = new DeepIndexObjectType()
    {
      SystemName = "acdbunderlaydefinition",
      FriendlyName = Resources.DeepIndexObjectType_UnderlayDefinition,
      CategoryName = categoryName,
      IsContainer = true
    };

    internal static string SUBCLASS_2012_MLEADERSTYLETABLERECORD = "acdbmleaderstyle";
    internal static string SUBCLASS_2012_LAYOUTTABLERECORD = "acdblayout";


    /// <summary>
    /// The 17 kinds advertised for both extensions. The DWG and DWT configs share this same array
    /// instance, so changing an element shows up in both.
    /// </summary>
    private DeepIndexObjectType[] m_supportedObjectTypes = new DeepIndexObjectType[]
    {
      TYPE_ATTRIBUTEREF,
      TYPE_BLOCKDEF,
      TYPE_BLOCKDEF_XREF,
      TYPE_BLOCKREF,
      TYPE_DIMENSION,
      TYPE_DIMSTYLE,
      TYPE_FEATURECONTROLFRAME,
      TYPE_LAYER,
      TYPE_LAYOUT,
      TYPE_LINETYPE,
      TYPE_MLEADER,
      TYPE_MLEADERSTYLE,
      TYPE_MTEXT,
      TYPE_TABLESTYLE,
      TYPE_TABLE,
      TYPE_TEXT,
      TYPE_TEXTSTYLE
    };

    /// <summary>
    /// Get the configurations of the requested file extensions
    /// </summary>
    /// <param name="fileExtensions">the file extensions to look up.</param>
    /// <returns>an array of file extension configuration objects, null for unsupported extensions.</returns>
    public FileExtensionConfig[] GetFileExtensionConfigs(string[] fileExtensions)
    {
      // The lookup is built only on the first call and reused by every later call on this
      // instance.
      if (m_fileTypeConfigsByExtension == null)
      {
        // Lazy-create this mapping
        m_fileTypeConfigsByExtension = new Dictionary<string, FileExtensionConfig>();

        // Keys are the uppercase strings "DWG" and "DWT", and the Dictionary compares them
        // case-sensitively, so "dwg" or ".DWG" get null.
        m_fileTypeConfigsByExtension.Add("DWG", new FileExtensionConfig()
        {
          FileExtension = "DWG",
          FriendlyName = Resources.DWG_FriendlyName,
          SupportsDeepIndexing = true,
          SupportsFullContents = true,
          DeepIndexObjectTypes = m_supportedObjectTypes
        });
        m_fileTypeConfigsByExtension.Add("DWT", new FileExtensionConfig()
        {
          FileExtension = "DWT",
          FriendlyName = Resources.DWT_FriendlyName,
          SupportsDeepIndexing = true,
          SupportsFullContents = true,
          DeepIndexObjectTypes = m_supportedObjectTypes
        });
      }

      List<FileExtensionConfig> configs = new List<FileExtensionConfig>();
      // The output array parallels the input: same length and order, with null in place of each
      // unmatched extension. A null extension makes ContainsKey throw ArgumentNullException.
      foreach (string fileExtension in fileExtensions)
      {
        if (m_fileTypeConfigsByExtension.ContainsKey(fileExtension))
        {
          configs.Add(m_fileTypeConfigsByExtension[fileExtension]);
        }
        else
        {
          configs.Add(null);
        }
      }
      // For example, input {"DWG", "PDF", "DWT"} returns {DWG config, null, DWT config}.
      return configs.ToArray();
    }
    #endregion Indexing methods

  }
}
