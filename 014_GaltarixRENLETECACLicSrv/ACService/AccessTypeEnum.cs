namespace Galtarix.ACService
{
    /// <summary>
    /// The access that a service needs to a resource.
    /// </summary>
    public enum AccessTypeEnum
    {
        Read = 1,
        Write = 2,
        ReadWrite = Read | Write
    }
}
