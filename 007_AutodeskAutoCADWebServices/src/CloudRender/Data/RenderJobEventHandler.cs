/*
 * Declares the handler signature for events that pass a RenderJobEventArgs along with their
 * sender.
 */
namespace Autodesk.AutoCAD.WebServices.CloudRender.Data
{
    public delegate void RenderJobEventHandler(object sender, RenderJobEventArgs e);
}
