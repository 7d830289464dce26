/*
 * Converts the entries of an AutoCAD named-object dictionary into flat lists of index properties.
 * The base reader opens the dictionary inside the caller's transaction and opens each entry for
 * read. For each entry it emits a handle property, a subclass-name property and a usage property
 * from the caller's delegate, then adds whatever the concrete reader's GetCustomProperties
 * returns. Each subclass casts the entry to the object kind it expects and reads its name plus a
 * few descriptive fields. Every property of one entry carries that entry's handle string as its
 * id.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ShareViewProps;
using System;
using System.IO;
using System.Collections.Generic;
using Connect.Extraction.Extractors.AutoCADExtractor;

using CEX = Connect.Extraction;
using System.Drawing;
using System.Drawing.Imaging;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    /// <summary>
    /// Template for reading one dictionary: Read drives the loop and builds the common properties,
    /// and subclasses supply only the per-type properties.
    /// </summary>
    internal abstract class DictionaryReader
    {
        /// <summary>
        /// Returns an empty list when the id is null or invalid. Otherwise, for each entry that
        /// reads without an AutoCAD runtime exception, it returns the handle, subclass-name and
        /// usage properties followed by the custom ones, in the order the dictionary enumerates its
        /// entries.
        /// </summary>
        public List<IndexObjectProperty> Read(Transaction transaction, ObjectId dictionaryId, GetUsagePropertyDelegate getUsagePropCbk)
        {
            List<IndexObjectProperty> allProperties = new List<IndexObjectProperty>(6); // 6 is initial capacity

            if (!dictionaryId.IsNull && dictionaryId.IsValid)
            {
                // Opened for read within the caller's transaction; the using block disposes the
                // wrapper once every entry has been visited.
                using (DBDictionary dictionary = transaction.GetObject(dictionaryId, OpenMode.ForRead) as DBDictionary)
                {
                    foreach (DBDictionaryEntry entry in dictionary)
                    {
                        try
                        {
                            // Each entry is opened again by its key through the same transaction.
                            // A runtime exception here or in any later step skips only this entry.
                            using (DBObject obj = transaction.GetObject(dictionary[entry.Key], OpenMode.ForRead))
                            {
                                // Properties are gathered in a separate list and merged only after
                                // every step has succeeded. A failure partway through
                                // GetCustomProperties therefore leaves no half-built entry in the
                                // result.
                                List<IndexObjectProperty> entryProperties = new List<IndexObjectProperty>();

                                // The handle string becomes the id on every property produced for
                                // this entry, including the custom ones.
                                string objectPropertyId = obj.Id.Handle.ToString();

                                entryProperties.Add(ACADIndexer.GetHandleProperty(objectPropertyId));

                                entryProperties.Add(ACADIndexer.GetSubClassNameProp(objectPropertyId, obj.GetRXClass().Name));

                                // The caller's delegate decides the usage property from the object
                                // id and handle string, and its result is added exactly as
                                // returned.
                                IndexObjectProperty usageProperty = getUsagePropCbk.Invoke(obj.Id, objectPropertyId);
                                entryProperties.Add(usageProperty);
                                IndexObjectProperty[] customProperties = GetCustomProperties(obj, objectPropertyId, transaction);
                                entryProperties.AddRange(customProperties);
                                allProperties.AddRange(entryProperties);
                            }
                        }
                        catch (Autodesk.AutoCAD.Runtime.Exception ex)
                        {
                            // The error status is read, the entry is dropped, and the loop
                            // continues with the next key.
                            ErrorStatus es = ex.ErrorStatus;
                        }
                    }
                }
            }
            return allProperties;
        }

        /// <summary>
        /// Retrieves properties of the AutoCAD object instance.
        /// </summary>
        /// <param name="obj"></param>
        /// <returns></returns>
        protected abstract IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction);

    }

    /// <summary>
    /// Reports a layout's name, its current plot style sheet, and a description built from the plot
    /// device and paper.
    /// </summary>
    internal class LayoutDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            Layout layout = obj as Layout;

            // Example: a layout on device "PlotterA" with media "A4" gets the description
            // "PlotterA ~ A4".
            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER, 
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME, 
                    IndexObjectPropertyType.String, 
                    layout.LayoutName),

                new IndexObjectProperty(propertyId, null, 
                    PropertyDefConstants.DEEPINDEX_STYLESHEET_PROPNAME, 
                    IndexObjectPropertyType.String, 
                    layout.CurrentStyleSheet),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Description,
                    IndexObjectPropertyType.String,
                    layout.PlotConfigurationName + " ~ " + layout.CanonicalMediaName) {} // substituting PlotStyleTableName property with the combination of 
                                                                                         // Plot Device name and Plot Paper size as PlotStyleTableName is gonna be deprecated
            };


            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports a material's name and description.
    /// </summary>
    internal class MaterialDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            Material mat = obj as Material;

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    mat.Name),
                    new IndexObjectProperty(propertyId,null,
                    Resources.PropertyDisplayName_Description,
                        IndexObjectPropertyType.String,
                    mat.Description)
            };


            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports only the multileader style name; no description property is produced for this kind.
    /// </summary>
    internal class MLeaderStyleDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            MLeaderStyle mlstyle = obj as MLeaderStyle;

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    mlstyle.Name)
            };

            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports an mline style's name and description.
    /// </summary>
    internal class MlineStyleDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            MlineStyle mlineStyle = obj as MlineStyle;

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    mlineStyle.Name),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Description,
                    IndexObjectPropertyType.String,
                    mlineStyle.Description)
            };


            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports the named plot setup and, as for layouts, a description of the form device ~ media.
    /// </summary>
    internal class PlotSettingsDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            PlotSettings plotSettings = obj as PlotSettings;

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    plotSettings.PlotSettingsName),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Description,
                    IndexObjectPropertyType.String,
                    plotSettings.PlotConfigurationName + " ~ " + plotSettings.CanonicalMediaName) // substituting PlotStyleTableName property with the combination of 
                                                                                                  // Plot Device name and Plot Paper size as PlotStyleTableName is gonna be deprecated
            };


            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports raster image definitions: name, file type, folder, load status and full source file
    /// name. It also flags definitions that are unloaded and have no active file.
    /// </summary>
    internal class RasterImageDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            // The image name is the key under which the definition is stored in its owning
            // dictionary, so the owner is opened to look that key up.
            DBDictionary dictionary = transaction.GetObject(obj.OwnerId, OpenMode.ForRead) as DBDictionary;
            string imageName = dictionary.NameAt(obj.ObjectId);

            RasterImageDef imagedef = obj as RasterImageDef;

            // An unloaded image is reported as missing only when no active file name can be read
            // either. The empty default also covers the case where reading that name throws.
            if (!imagedef.IsLoaded)
            {
                String activeFileName = "";

                try
                {
                    activeFileName = imagedef.ActiveFileName;
                }
                catch (Autodesk.AutoCAD.Runtime.Exception)
                {
                    // C3D will throw exception when ActiveFileName is queried on unloaded Ref
                }

                //additional check to report issue only in case when data is missing on the record and file itself is not loaded
                if (activeFileName.Length == 0)
                {
                    Utils.ReportMissingImage(imagedef);
                }
            }

            string fileName = String.Empty;

            try
            {
                // If reading the source file name throws, the name stays empty and the path falls
                // back to the placeholder below.
                fileName = imagedef.SourceFileName;
            }
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                // running into this issue when image ref is missing
            }

            string fileDir;

            if (String.IsNullOrEmpty(fileName))
            {
                // Example: an image stored under "logo" with no source file gets the path
                // "*logo*MISSING-SOURCE-FILENAME*".
                fileDir = String.Format("*{0}*MISSING-SOURCE-FILENAME*", imageName);
            }
            else
            {
                // Only the folder goes into the Path property; for example, "images\site\plan.png"
                // gives "images\site". The full name is kept in the last property.
                fileDir = Path.GetDirectoryName(fileName);
            }

            string fileStatus = imagedef.IsLoaded ? "Loaded" : "Unloaded";

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    imageName),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Type,
                    IndexObjectPropertyType.String,
                    imagedef.FileType),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Path,
                    IndexObjectPropertyType.String,
                    fileDir),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Status,
                    IndexObjectPropertyType.String,
                    fileStatus),

                new IndexObjectProperty(propertyId, null, "Image-PropDbXref", IndexObjectPropertyType.String, fileName)
            };

            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports DGN, DWF and PDF underlay definitions with name, format and source file. Unloaded
    /// definitions with no active file are flagged the same way as raster images.
    /// </summary>
    internal class UnderlayDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {

            IndexObjectProperty[] fprops = null;

            // As with raster images, the underlay name is its key in the owning dictionary.
            DBDictionary dictionary = transaction.GetObject(obj.OwnerId, OpenMode.ForRead) as DBDictionary;
            string underlayName = dictionary.NameAt(obj.ObjectId);

            string type = "";
            // This is an exact type comparison, so any other definition type leaves the type value
            // empty.
            if (obj.GetType() == typeof(DgnDefinition))
            {
                type = PropertyDefConstants.DEEPINDEX_UNDERLAY_TYPE_DGN_PROPVALUE;
            }
            else if (obj.GetType() == typeof(DwfDefinition))
            {
                type = PropertyDefConstants.DEEPINDEX_UNDERLAY_TYPE_DWF_PROPVALUE;
            }
            else if (obj.GetType() == typeof(PdfDefinition))
            {
                type = PropertyDefConstants.DEEPINDEX_UNDERLAY_TYPE_PDF_PROPVALUE;
            }

            UnderlayDefinition underlay = obj as UnderlayDefinition;

            // Same missing-file rule as for raster images: report only when the underlay is not
            // loaded and no active file name can be read.
            if (!underlay.Loaded) // file is unloaded (not loaded) issue
            {
                String activeFileName = "";

                try
                {
                    activeFileName = underlay.ActiveFileName; 
                }
                catch (Autodesk.AutoCAD.Runtime.Exception)
                {
                    // C3D will throw exception when ActiveFileName is queried on unloaded Ref
                }
                
                //additional check to report issue only in case when data is missing on the record and file itself is not loaded
                if (activeFileName.Length == 0)
                {
                    Utils.ReportMissingUnderlay(underlay);
                }
            }

            // Path and the xref property both carry the full source file name, unlike raster
            // images, where Path holds only the folder.
            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER, PropertyDefConstants.DEEPINDEX_NAME_PROPNAME, IndexObjectPropertyType.String, underlayName),
                new IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Type, IndexObjectPropertyType.String, type),
                new IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Path, IndexObjectPropertyType.String, underlay.SourceFileName),
                new IndexObjectProperty(propertyId, null, "Underlay-PropDbXref", IndexObjectPropertyType.String, underlay.SourceFileName)
            };

            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports a table style's name and description.
    /// </summary>
    internal class TableStyleDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            TableStyle tableStyle = obj as TableStyle;

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    tableStyle.Name),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Description,
                    IndexObjectPropertyType.String,
                    tableStyle.Description)
            };

            return fprops;
        } // GetCustomProperties - override
    }

    /// <summary>
    /// Reports a visual style's name and description.
    /// </summary>
    internal class DBVisualStyleDictionaryReader : DictionaryReader
    {
        protected override IndexObjectProperty[] GetCustomProperties(DBObject obj, string propertyId, Transaction transaction)
        {
            IndexObjectProperty[] fprops = null;

            DBVisualStyle visualStyle = obj as DBVisualStyle;

            fprops = new IndexObjectProperty[] {
                new IndexObjectProperty(propertyId, Extractor.NAME_MONIKER,
                    PropertyDefConstants.DEEPINDEX_NAME_PROPNAME,
                    IndexObjectPropertyType.String,
                    visualStyle.Name),

                new IndexObjectProperty(propertyId, null,
                    Resources.PropertyDisplayName_Description,
                    IndexObjectPropertyType.String,
                    visualStyle.Description)
            };

            return fprops;
        } // GetCustomProperties - override
    }
}
