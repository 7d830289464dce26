namespace Autodesk.AutoCAD.WebServices.Clients
{
    /// <summary>
    /// The HTTP methods that the clients send; a request's method is the member's name.
    /// </summary>
    public enum HttpMethod
    {
        GET,
        POST,
        PUT
    }
}
