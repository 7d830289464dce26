// Stand-in for the CAD system: the animations of the InfoCenter's sign-in button.
namespace Autodesk.Internal.InfoCenter
{
    public enum WebServicesAnimationType
    {
        Upload
    }
}
