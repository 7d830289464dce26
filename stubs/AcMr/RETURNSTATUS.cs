// Stand-in for the CAD system's action recorder module: how a prompt was answered.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public enum RETURNSTATUS
    {
        RTNORM = 5100,
        RTNONE = 5000,
        RTCAN = -5002,
        RTKWORD = -5005,
    }
}
