namespace Autodesk.AutoCAD.WebServices.CloudRender.Data
{
    /// <summary>
    /// The stages of a render job, in the order that RenderJobManager drives it; Failed, Cancelled
    /// and UserLoggedOut end it.
    /// </summary>
    public enum RenderJobStatus
    {
        Created,
        Converting,
        Uploading,
        Rendering,
        Completed,
        Failed,
        Cancelled,
        UserLoggedOut
    }
}
