// Stands in for the COM object model of the capture modules (validation "index.exe", recognition
// "fp.exe") as its interop assembly shows it: a coclass interface over each _interface. The modules
// are not in the project; they hand these objects to part 057's script host, which only calls them.
using System.Collections;

namespace Galtarix.AscentCaptureModule
{
    public interface Batch
    {
    }

    public interface _Document
    {
        Batch Batch { get; }
        IndexFields IndexFields { get; }
    }

    public interface Document : _Document
    {
    }

    public interface _Folder
    {
        Batch Batch { get; }
        IndexFields IndexFields { get; }
    }

    public interface Folder : _Folder
    {
    }

    public interface _BatchField
    {
        string Name { get; }
        string Value { get; set; }
        string TypeName { get; }
        int Length { get; }
        int SqlType { get; }
        int NumericPrecision { get; }
        int NumericScale { get; }
        string get_TypeCustomStorageString(string strName);
    }

    public interface BatchField : _BatchField
    {
    }

    public interface _IndexField : _BatchField
    {
        Table Table { get; }
    }

    public interface IndexField : _IndexField
    {
    }

    public interface IndexFields : IEnumerable
    {
        IndexField this[object vIndex] { get; }
    }

    public interface Table
    {
        TableRows TableRows { get; }
    }

    public interface TableRows
    {
        TableRow this[int nIndex] { get; }
    }

    public interface TableRow
    {
        IndexFields IndexFields { get; }
    }
}
