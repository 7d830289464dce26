// Stand-in for the CAD system: the handler of a click on an InfoCenter balloon.
namespace Autodesk.Private.InfoCenter
{
    public delegate void BalloonFunctionClickedEventHandler(object balloon, System.EventArgs e);
}
