// Stand-in for the CAD system's drawing-indexing runtime: the names of its property sets, properties
// and data types, from which the property monikers are built (Util.BuildMonikerString).
namespace Autodesk.AutoCAD.DwgIndx
{
    /// <summary>
    /// Holds only plain string constants: four data type names, then several property set
    /// identifiers, each followed by the property names that belong to it.
    /// </summary>
    public static class PropertyDefConstants
    {
        public const string PROPERTYDATATYPE_NVARCHAR = "nvarchar";
        public const string PROPERTYDATATYPE_INT = "int";
        public const string PROPERTYDATATYPE_DATETIME = "datetime";
        public const string PROPERTYDATATYPE_IMAGE = "image";

        public const string SUMMARYINFO_PROPERTYSETID = "SummaryInformation";
        public const string SUMMARYINFO_THUMBNAIL_PROPID = "Thumbnail";

        public const string PROPERTYPROVIDER_PROPERTYSETID = "File";
        public const string PROPERTYPROVIDER_NAME_PROPNAME = "Name";
        public const string PROPERTYPROVIDER_CREATEDATE_PROPNAME = "Created";
        public const string PROPERTYPROVIDER_FILESIZE_PROPNAME = "Size";
        public const string PROPERTYPROVIDER_LASTWRITE_PROPNAME = "Modified";

        public const string DEEPINDEX_PROPERTYSETID = "DeepIndex";
        public const string DEEPINDEX_NAME_PROPNAME = "Name";
        public const string DEEPINDEX_PARENT_PROPNAME = "Parent";
        public const string DEEPINDEX_ACDBHANDLE_PROPNAME = "Handle";
        public const string DEEPINDEX_SUBCLASS_PROPNAME = "SubClass";
        public const string DEEPINDEX_SUBCLASSDISPLAY_PROPNAME = "SubClassDisplay";
        public const string DEEPINDEX_THUMBNAIL_PROPNAME = "Thumbnail";
        public const string DEEPINDEX_TEXTCONTENT_PROPNAME = "TextContent";
        public const string DEEPINDEX_CONTENTLANGUAGE_PROPNAME = "ContentLanguage";
        public const string DEEPINDEX_DBOLDIDPTR_PROPNAME = "DbOldIdPtr";
    }
}
