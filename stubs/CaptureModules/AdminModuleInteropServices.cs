// Stands in for the managed object model of the administration module that it hands to part 057's
// script generator: the document and folder classes with their index fields, the recognition
// profiles and the field types, each looked up by name. The module is not in the project.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Galtarix.Capture.AdminModule.InteropServices
{
    public interface AdminApplication : IDisposable
    {
        IReadOnlyDictionary<string, IDocumentClass> DocumentClasses { get; }
        IReadOnlyDictionary<string, IFolderClass> FolderClasses { get; }
        IReadOnlyDictionary<string, IRecognitionProf> RecognitionProfs { get; }
        IReadOnlyDictionary<string, IFieldType> FieldTypes { get; }
    }

    public interface IDocumentClass
    {
        IIndexFields IndexFields { get; }
    }

    public interface DocumentClass : IDocumentClass, IDisposable
    {
    }

    public interface IFolderClass
    {
        IIndexFields IndexFields { get; }
    }

    public interface FolderClass : IFolderClass, IDisposable
    {
    }

    public interface IRecognitionProf
    {
        string Name { get; }
    }

    public interface RecognitionProf : IRecognitionProf, IDisposable
    {
    }

    public interface IFieldType
    {
        string Name { get; }
    }

    public interface FieldType : IFieldType, IDisposable
    {
    }

    public interface IIndexFields : IEnumerable
    {
    }

    public interface IndexFields : IIndexFields, IDisposable
    {
    }

    public interface IndexField
    {
        string Name { get; }
    }
}
