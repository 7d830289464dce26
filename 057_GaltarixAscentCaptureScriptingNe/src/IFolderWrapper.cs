/*
 * Disposable wrapper giving untyped access to a folder, a batch and the index fields, plus a
 * runtime Type and a managed-scripting flag.
 */
namespace Galtarix.AscentCapture.Scripting.NetScript
{
    internal interface  IFolderWrapper : System.IDisposable
    {
        /// <summary>
        /// Folder object
        /// </summary>
        object Folder { get; }

        /// <summary>
        /// Batch object
        /// </summary>
        object Batch { get; }

        object IndexFields { get; }

        System.Type Type { get; }

        bool IsManagedScripting { get; }
    }
}
