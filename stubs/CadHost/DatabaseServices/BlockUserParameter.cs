// Stand-in for the CAD system: a user parameter of a dynamic block (a named value of a type).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockUserParameter : BlockParameter
    {
        public UserParameterType UserParamType { get; internal set; }

        /// <summary>Shown in the properties palette.</summary>
        internal bool Visible { get; set; }
    }
}
