namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
    // The render service's values. Each travels as its member's name and is read back with
    // RaaSEnumParser, so a name that the service sends and no member has reads as the first member.

    /// <summary>The state of one rendering on the render service.</summary>
    public enum RaaSStatus
    {
        Unknown,
        Queued,
        Processing,
        Complete,
        Error,
        Canceled
    }

    public enum RaaSKernelType
    {
        Unknown,
        RapidRT_PR
    }

    public enum RaaSStorageType
    {
        Unknown,
        S3
    }

    public enum RaaSUserType
    {
        Acad
    }

    public enum RaaSWorkerType
    {
        Unkown,
        Acad
    }

    public enum RaaSRenderSetting
    {
        Unkown
    }
}
