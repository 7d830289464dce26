using ErrorStatus = Autodesk.AutoCAD.Runtime.ErrorStatus;
namespace Autodesk.AutoCAD.RecoverAll
{
	public delegate void ResponseDelegate(int i, int j, string str);
}
