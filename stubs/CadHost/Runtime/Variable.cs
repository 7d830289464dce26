// Stand-in for the CAD system: a system variable, read and written through the active drawing.
namespace Autodesk.AutoCAD.Runtime
{
    public sealed class Variable
    {
        internal Variable(string name)
        {
            Name = name;
        }

        public string Name { get; }

        /// <summary>The value; null for a variable that the host doesn't have.</summary>
        public object Value
        {
            get { return Autodesk.AutoCAD.ApplicationServices.Core.Application.TryGetSystemVariable(Name); }
            set { Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable(Name, value); }
        }
    }
}
