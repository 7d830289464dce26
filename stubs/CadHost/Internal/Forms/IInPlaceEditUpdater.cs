// Stand-in for the CAD system: the owner of an in-place editor, which checks and takes the edited text.
namespace Autodesk.AutoCAD.Internal.Forms
{
    public interface IInPlaceEditUpdater
    {
        bool IpeIsValidText(InPlaceEditControl edit, string text);

        void IpeUpdateText(InPlaceEditControl edit, string text);
    }
}
