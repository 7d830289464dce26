// Stand-in for the CAD system: the kinds of input that a prompt asks for (as the command line keeps them).
namespace Autodesk.AutoCAD.Internal.PreviousInput
{
    public static class PreviousInput
    {
        public enum InputModes
        {
            eNOMINAL_DIST,
            eNOMINAL_ANG,
            eNOMINAL_DUAL,
            eNOMINAL_I,
            eNOMINAL_SCA,
            eNOMINAL_STR,
            eNOMINAL_UPPERLEFT,
            eNOMINAL_X,
            eNOMINAL_SELL_RESULT,
            eNOMINAL_ZOOM_SCALE_WITH_X,
        }
    }
}
