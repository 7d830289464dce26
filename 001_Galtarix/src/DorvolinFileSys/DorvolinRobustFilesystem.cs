namespace Galtarix.DorvolinFileSys
{
    /// <summary>
    /// The type by which callers hold the robust filesystem; DorvolinRobustFilesystemClass
    /// implements it.
    /// </summary>
    public interface DorvolinRobustFilesystem : IDorvolinRobustFilesystem
    {
    }
}
