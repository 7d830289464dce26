// Stands in for the managed object model of the capture modules (validation, recognition) that
// part 057's script host and the scripts call. The modules are not in the project; they hand these
// objects in. Only the members that the host calls are here.
using System;
using System.Collections;

namespace Galtarix.Capture.CaptureModule.InteropServices
{
    public interface IBatch
    {
    }

    public interface IDocument
    {
        IBatch Batch { get; }
        IIndexFields IndexFields { get; }
    }

    public interface IFolder
    {
        IBatch Batch { get; }
        IIndexFields IndexFields { get; }
    }

    public interface IBatchField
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

    public interface IIndexField : IBatchField
    {
        Table Table { get; }
    }

    public interface IndexField : IIndexField
    {
        bool get_HasTypeCustomStorageString(string strName);
    }

    public interface IIndexFields : IEnumerable
    {
        IIndexField this[string strName] { get; }
    }

    public interface IndexFields : IIndexFields
    {
    }

    public interface Table
    {
        TableRows TableRows { get; }
    }

    public interface TableRows : IDisposable
    {
        TableRow this[int nRow] { get; }
    }

    public interface TableRow
    {
        IIndexFields IndexFields { get; }
    }
}
