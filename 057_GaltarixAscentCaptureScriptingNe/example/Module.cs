// The README example's object model: what a capture module hands to the script host, kept in
// memory. A batch with its batch fields, documents or folders with index fields, and a table field
// whose rows hold their own fields.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Galtarix.Capture.CaptureModule.InteropServices;

namespace CaptureModuleExample
{
    /// <summary>
    /// Batch fields sit in a plain list filled after construction; the example adds its operator
    /// field here.
    /// </summary>
    public class Batch : IBatch
    {
        public List<Field> Fields { get; } = new List<Field>();
    }

    /// <summary>
    /// Implements both IDocument and IFolder, so the same object can be handed to a document or a
    /// folder script load.
    /// </summary>
    public class Document : IDocument, IFolder
    {
        public Document(Batch oBatch, params Field[] aFields)
        {
            Batch = oBatch;
            // The given fields are copied into their own list, so the set of index fields is fixed
            // once built, while each field's Value stays writable.
            IndexFields = new Fields(aFields);
        }

        public IBatch Batch { get; }
        public IIndexFields IndexFields { get; }
    }

    /// <summary>An index field (or a batch field); a column of a table names its table.</summary>
    public class Field : IndexField
    {
        /// <summary>
        /// Defaults give an empty value, length 40 and no table; only a column of a table field
        /// passes its Table, as the example's Price fields do.
        /// </summary>
        public Field(string strName, string strTypeName, string strValue = "", int nLength = 40, Table oTable = null)
        {
            Name = strName;
            TypeName = strTypeName;
            Value = strValue;
            Length = nLength;
            Table = oTable;
        }

        public string Name { get; }
        public string Value { get; set; }
        public string TypeName { get; }
        public int Length { get; }
        /// <summary>
        /// These three are left at zero unless set; the example never sets them.
        /// </summary>
        public int SqlType { get; set; }
        public int NumericPrecision { get; set; }
        public int NumericScale { get; set; }
        public Galtarix.Capture.CaptureModule.InteropServices.Table Table { get; }
        public Dictionary<string, string> TypeCustomStorage { get; } = new Dictionary<string, string>();
        /// <summary>
        /// An unknown name gives an empty string rather than failing;
        /// get_HasTypeCustomStorageString tells a stored empty value apart from a missing one.
        /// </summary>
        public string get_TypeCustomStorageString(string strName) => TypeCustomStorage.TryGetValue(strName, out var s) ? s : "";
        public bool get_HasTypeCustomStorageString(string strName) => TypeCustomStorage.ContainsKey(strName);
    }

    public class Fields : IndexFields
    {
        /// <summary>
        /// Name lookup returns the first field whose name matches exactly, so duplicate names hide
        /// all but the first.
        /// </summary>
        private readonly List<Field> m_oFields;

        public Fields(IEnumerable<Field> oFields)
        {
            m_oFields = oFields.ToList();
        }

        // As the module's COM collection does, an unknown name fails.
        public IIndexField this[string strName] =>
            m_oFields.FirstOrDefault(f => f.Name == strName) ?? throw new COMException("No index field " + strName);

        /// <summary>
        /// Enumerates the Field objects in the order they were given.
        /// </summary>
        public IEnumerator GetEnumerator() => m_oFields.GetEnumerator();
    }

    /// <summary>A table field: its rows, numbered from 1.</summary>
    public class Table : Galtarix.Capture.CaptureModule.InteropServices.Table, TableRows
    {
        /// <summary>
        /// Rows are kept zero-based here; the indexer below is one-based.
        /// </summary>
        public List<Row> Rows { get; } = new List<Row>();
        /// <summary>
        /// The table is its own row collection, so TableRows hands back this object.
        /// </summary>
        public TableRows TableRows => this;

        /// <summary>
        /// With two rows, this[2] returns Rows[1]; this[0] or this[3] throws COMException.
        /// </summary>
        public TableRow this[int nRow] =>
            nRow >= 1 && nRow <= Rows.Count ? Rows[nRow - 1] : throw new COMException("No row " + nRow);

        public void Dispose()
        {
        }
    }

    public class Row : TableRow
    {
        public Row(params Field[] aFields)
        {
            // Each row has its own Fields collection, so a column name is looked up within one
            // row.
            IndexFields = new Fields(aFields);
        }

        public IIndexFields IndexFields { get; }
    }
}

namespace CaptureModuleExample.Admin
{
    using Galtarix.Capture.AdminModule.InteropServices;

    /// <summary>The administration module's part: its document classes, each with its index fields.</summary>
    public class AdminApplication : Galtarix.Capture.AdminModule.InteropServices.AdminApplication
    {
        public AdminApplication(params DocumentClass[] aClasses)
        {
            // Classes are keyed by Name; two classes with the same name make ToDictionary throw.
            DocumentClasses = aClasses.ToDictionary(c => c.Name, c => (IDocumentClass)c);
        }

        public IReadOnlyDictionary<string, IDocumentClass> DocumentClasses { get; }
        /// <summary>
        /// Folder classes, recognition profiles and field types are always empty here.
        /// </summary>
        public IReadOnlyDictionary<string, IFolderClass> FolderClasses { get; } = new Dictionary<string, IFolderClass>();
        public IReadOnlyDictionary<string, IRecognitionProf> RecognitionProfs { get; } = new Dictionary<string, IRecognitionProf>();
        public IReadOnlyDictionary<string, IFieldType> FieldTypes { get; } = new Dictionary<string, IFieldType>();

        public void Dispose()
        {
        }
    }

    /// <summary>
    /// The class acts as its own index field collection, which IndexFields returns.
    /// </summary>
    public class DocumentClass : Galtarix.Capture.AdminModule.InteropServices.DocumentClass, IndexFields
    {
        private readonly List<ClassField> m_oFields;

        public DocumentClass(string strName, IEnumerable<string> oFieldNames)
        {
            Name = strName;
            // Each field name becomes a ClassField that carries only its name.
            m_oFields = oFieldNames.Select(n => new ClassField { Name = n }).ToList();
        }

        public string Name { get; }
        public IIndexFields IndexFields => this;
        public IEnumerator GetEnumerator() => m_oFields.GetEnumerator();

        public void Dispose()
        {
        }
    }

    public class ClassField : IndexField
    {
        public string Name { get; set; }
    }
}
