// Stand-in for the CAD system: the block authoring services: the callbacks that the block editor calls
// to open a plug-in's dialogs (registered by the plug-in, called by the host's BTABLE, see
// Host/BlockEditor), the kinds of block parameters, and new user parameters in the block being edited.
using System.Linq;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.Internal.Windows;
using HostUserParameterType = Autodesk.AutoCAD.DatabaseServices.UserParameterType;

namespace Autodesk.AutoCAD
{
    /// <summary>
    /// Keeps the dialog callbacks that a plug-in registers for the host's block editor, and works
    /// on the block open there through EditedGraph. CreateParameter checks the name against an
    /// identifier pattern and the graph's parameter names, ignoring case. It maps the kind to a
    /// data type, normalizes the value text and adds the parameter as a graph node. Any refusal
    /// gives Null and a command-line message.
    /// </summary>
    public static class AcAeNetServices
    {
        [System.Flags]
        public enum BlockParameterType
        {
            None = 0,
            Input = 1,
            Visibility = 2,
        }

        public enum UserParameterType
        {
            Real,
            Distance,
            Angle,
            Integer,
            YesNo,
            String,
            Custom,
        }

        internal static InvokeLookupDialog LookupDialogProc { get; private set; }

        internal static InvokeBTableDialog BTableDialogProc { get; private set; }

        internal static InvokeBTableDialog2 BTableDialog2Proc { get; private set; }

        internal static InvokeBTableDialog3 BTableDialog3Proc { get; private set; }

        internal static InvokeBESettings BESettingsProc { get; private set; }

        public static void SetInvokeLookupDialogProc(InvokeLookupDialog proc) => LookupDialogProc = proc;

        public static void SetInvokeBTableDialogProc(InvokeBTableDialog proc) => BTableDialogProc = proc;

        public static void SetInvokeBTableDialog2Proc(InvokeBTableDialog2 proc) => BTableDialog2Proc = proc;

        public static void SetInvokeBTableDialog3Proc(InvokeBTableDialog3 proc) => BTableDialog3Proc = proc;

        public static void SetInvokeBESettingsProc(InvokeBESettings proc) => BESettingsProc = proc;

        /// <summary>The evaluation graph of the block open in the block editor (Null when none is).</summary>
        internal static ObjectId EditedGraph { get; set; }

        public static BlockParameterType GetBlockParameterType(BlockParameter parameter) => (BlockParameterType)parameter.Kind;

        public static UserParameterType GetUserParameterType(BlockParameter parameter)
        {
            if (!(parameter is BlockUserParameter user))
                return UserParameterType.Custom;
            switch (user.UserParamType)
            {
                case HostUserParameterType.Distance:
                case HostUserParameterType.X:
                case HostUserParameterType.Y:
                    return UserParameterType.Distance;
                case HostUserParameterType.Angle: return UserParameterType.Angle;
                case HostUserParameterType.Integer: return UserParameterType.Integer;
                case HostUserParameterType.YesNo: return UserParameterType.YesNo;
                case HostUserParameterType.String: return UserParameterType.String;
                case HostUserParameterType.Real: return UserParameterType.Real;
                default: return UserParameterType.Custom;
            }
        }

        /// <summary>A name of the block's parameters that isn't used yet: the prefix and a number (user1, user2, ...).</summary>
        public static string GenerateUniqueVariableName(string prefix)
        {
            var names = ParameterNames();
            int n = 1;
            // With user1 and user3 taken, the prefix user gives user2. This check is
            // case-sensitive, unlike the name check in CreateParameter.
            while (names.Contains(prefix + n))
                n++;
            return prefix + n;
        }

        private static string[] ParameterNames()
        {
            if (EditedGraph.IsNull)
                return new string[0];
            var graph = (EvalGraph)EditedGraph.Database.GetObject(EditedGraph);
            return graph.Nodes.Values.Select(id => id.Database.GetObject(id)).OfType<BlockParameter>().Select(p => p.Name).ToArray();
        }

        /// <summary>
        /// A user parameter in the edited block, its value given as text of the type. A name that is no
        /// identifier or is taken, or a value that isn't of the type, is refused on the command line: Null.
        /// </summary>
        public static ObjectId CreateParameter(string name, string value, UserParameterType type, bool showInPalette)
        {
            var editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            if (EditedGraph.IsNull)
            {
                editor.WriteMessage("\nNo block is open in the block editor.\n");
                return ObjectId.Null;
            }
            if (!Regex.IsMatch(name ?? "", @"^[A-Za-z_][A-Za-z0-9_]*$") || ParameterNames().Contains(name, System.StringComparer.OrdinalIgnoreCase))
            {
                editor.WriteMessage("\nInvalid or duplicate parameter name: " + name + "\n");
                return ObjectId.Null;
            }
            DwgDataType dataType;
            HostUserParameterType userType;
            switch (type)
            {
                case UserParameterType.Distance: (dataType, userType) = (DwgDataType.DwgReal, HostUserParameterType.Distance); break;
                case UserParameterType.Angle: (dataType, userType) = (DwgDataType.DwgReal, HostUserParameterType.Angle); break;
                case UserParameterType.Integer: (dataType, userType) = (DwgDataType.DwgInt32, HostUserParameterType.Integer); break;
                case UserParameterType.YesNo: (dataType, userType) = (DwgDataType.DwgInt16, HostUserParameterType.YesNo); break;
                case UserParameterType.String: (dataType, userType) = (DwgDataType.DwgText, HostUserParameterType.String); break;
                default: (dataType, userType) = (DwgDataType.DwgReal, HostUserParameterType.Real); break;
            }
            ResultBuffer current;
            try
            {
                // Distances and angles are read in the current units and stored as invariant
                // numbers. Yes/no takes True, False, 1 or 0, in any case. Any other yes/no text
                // throws FormatException, which the catch below reports.
                string text = (value ?? "").Trim();
                if (type == UserParameterType.Distance)
                    text = Autodesk.AutoCAD.Runtime.Converter.StringToDistance(text).ToString(System.Globalization.CultureInfo.InvariantCulture);
                else if (type == UserParameterType.Angle)
                    text = Autodesk.AutoCAD.Runtime.Converter.StringToAngle(text).ToString(System.Globalization.CultureInfo.InvariantCulture);
                else if (type == UserParameterType.YesNo)
                    text = text.Equals("True", System.StringComparison.OrdinalIgnoreCase) || text == "1" ? "1" : text.Equals("False", System.StringComparison.OrdinalIgnoreCase) || text == "0" ? "0" : null;
                current = BlockPropertiesTableRowCollection.Value(dataType, text ?? throw new System.FormatException());
            }
            catch (System.Exception ex) when (ex is System.FormatException || ex is System.OverflowException || ex is Autodesk.AutoCAD.Runtime.Exception)
            {
                editor.WriteMessage("\nInvalid value for a " + type + " parameter: " + value + "\n");
                return ObjectId.Null;
            }
            var parameter = new BlockUserParameter { Name = name, UserParamType = userType, Visible = showInPalette };
            parameter.Properties.Add(new BlockParameterPropertyDescriptor
            {
                PropertyName = name, ConnectionName = "Value", PropertyType = (short)dataType,
                UnitsType = type == UserParameterType.Angle ? (int)RangeParser.Unit.Angular : type == UserParameterType.Distance ? (int)RangeParser.Unit.Distance : 0,
            });
            parameter.Values[name] = current;
            return CadHost.BlockEditor.AddNode((EvalGraph)EditedGraph.Database.GetObject(EditedGraph), parameter, 0);
        }
    }
}
