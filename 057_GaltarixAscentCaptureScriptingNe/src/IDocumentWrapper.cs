/*
 * Disposable wrapper giving untyped access to a document, a batch and the index fields, plus a
 * runtime Type and a managed-scripting flag.
 */
namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal interface  IDocumentWrapper : System.IDisposable
    {
        /// <summary>
        /// Document object
        /// </summary>
        object Document { get; }

        /// <summary>
        /// Batch object
        /// </summary>
        object Batch { get; }

        object IndexFields { get; }

        System.Type Type { get; }

        bool IsManagedScripting { get; }
    }
}
