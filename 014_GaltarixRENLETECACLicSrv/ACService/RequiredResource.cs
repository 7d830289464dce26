namespace Galtarix.ACService
{
    /// <summary>
    /// A file or folder that a service needs, with the access it needs to it.
    /// </summary>
    public class RequiredResource
    {
        public RequiredResource(string strPath, AccessTypeEnum eAccessType)
        {
        }
    }
}
