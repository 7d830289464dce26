// Stand-in for the CAD system: its block editor, as far as the block authoring dialogs need it.
// (bedit "FILE") opens a dynamic block in the block editor (BLOCKEDITOR 1): its evaluation graph is
// read from FILE, whose lines (';' starts a comment; node numbers are the graph's node ids) are
//   PARAM <node> <LINEAR|FLIP|USER|LOOKUP|VISIBILITY|OUTPUT> <name>     a block parameter
//   PROP <node> <property> <connection> <REAL|INT16|INT32|TEXT> <units 0|1|2> [<value>] [LIST v,v,...|INCREMENT min,increment,max]
//                                                                        a property of the parameter (units: none, angle, distance)
//   LOOKUP <node> <handle> <name>            a lookup action, its entity in the current space by that handle
//   LOOKUPCOL <node> <parameter node> <connection> <IN|OUT> [<unmatched value>]
//   LOOKUPROW <node> <value>|<value>|...     a row of the lookup table ('-' an empty cell)
//   BTABLE <node> [MUSTMATCH]                the block properties table
//   BTCOL <node> <parameter node> <property> [<default value>]
//   BTROW <node> <value>|<value>|...         a row of the block properties table ('-' an empty cell)
// (btable) calls the callback that the block authoring plug-in registered for the table, as the
// block editor's BTABLE does, and returns T when it was confirmed.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace CadHost
{
    public static class BlockEditor
    {
        [LispFunction("bedit")]
        public static object OpenBlock(ResultBuffer args)
        {
            string path = args?.AsArray().FirstOrDefault().Value as string;
            Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            var graph = new EvalGraph();
            db.AddObject(graph, 0);
            foreach (string raw in File.ReadAllLines(path))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                    continue;
                string[] p = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                uint node = uint.Parse(p[1], CultureInfo.InvariantCulture);
                switch (p[0].ToUpperInvariant())
                {
                    case "PARAM":
                        BlockParameter parameter = p[2] == "FLIP" ? new BlockFlipParameter() : p[2] == "USER" ? new BlockUserParameter() : p[2] == "LOOKUP" ? new BlockLookupParameter() : new BlockParameter();
                        parameter.Name = p[3];
                        parameter.Kind = p[2] == "VISIBILITY" ? 3 : p[2] == "OUTPUT" ? 0 : 1;
                        AddNode(graph, parameter, node);
                        break;
                    case "PROP":
                        var owner = (BlockParameter)Node(graph, node);
                        var type = (DwgDataType)Enum.Parse(typeof(DwgDataType), "Dwg" + p[4], true);
                        var property = new BlockParameterPropertyDescriptor { PropertyName = p[2], ConnectionName = p[3], PropertyType = (short)type, UnitsType = int.Parse(p[5], CultureInfo.InvariantCulture) };
                        int i = 6;
                        if (p.Length > i && p[i] != "LIST" && p[i] != "INCREMENT")
                            owner.Values[property.PropertyName] = BlockPropertiesTableRowCollection.Value(type, p[i++]);
                        if (p.Length > i + 1 && p[i] == "LIST")
                            property.ValueSetValues = p[i + 1].Split(',').Select(v => (object)BlockPropertiesTableRowCollection.Value(type, v).First().Value).ToArray();
                        else if (p.Length > i + 1 && p[i] == "INCREMENT")
                        {
                            double[] set = p[i + 1].Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
                            (property.Minimum, property.Increment, property.Maximum) = (set[0], set[1], set[2]);
                        }
                        owner.Properties.Add(property);
                        break;
                    case "LOOKUP":
                        var action = new BlockLookupAction { Name = p[3] };
                        AddNode(graph, action, node);
                        var entity = new BlockLookupActionEntity { Element = action.ObjectId, OwnerId = db.CurrentSpaceId };
                        ((BlockTableRecord)db.GetObject(db.CurrentSpaceId)).Entities.Add(db.AddObject(entity, long.Parse(p[2], NumberStyles.HexNumber)));
                        break;
                    case "LOOKUPCOL":
                        var lookup = (BlockLookupAction)Node(graph, node);
                        var source = (BlockParameter)Node(graph, uint.Parse(p[2], CultureInfo.InvariantCulture));
                        var described = source.Properties.First(d => d.ConnectionName == p[3]);
                        lookup.Columns.Add(new LookupColumnDescriptor
                        {
                            ConnectableId = uint.Parse(p[2], CultureInfo.InvariantCulture), ConnectionName = p[3], PropertyType = described.PropertyType,
                            PropertyUnits = described.UnitsType, IsOutputColumn = p[4] == "OUT", UnmatchedValue = p.Length > 5 ? p[5] : "",
                        });
                        break;
                    case "LOOKUPROW":
                        ((BlockLookupAction)Node(graph, node)).Cells.AddRange(Cells(line));
                        break;
                    case "BTABLE":
                        AddNode(graph, new BlockPropertiesTable { MustMatch = p.Length > 2 && p[2] == "MUSTMATCH" }, node);
                        break;
                    case "BTCOL":
                        var table = (BlockPropertiesTable)Node(graph, node);
                        var columnParameter = Node(graph, uint.Parse(p[2], CultureInfo.InvariantCulture));
                        var column = new BlockPropertiesTableColumn(table, columnParameter.ObjectId, p[3]);
                        if (p.Length > 4)
                            column.DefaultValue = BlockPropertiesTableRowCollection.Value(column.Parameter.DataType, p[4]);
                        table.Columns.Add(column);
                        break;
                    case "BTROW":
                        var rowsOf = (BlockPropertiesTable)Node(graph, node);
                        BlockPropertiesTableRow row = rowsOf.Rows.AddItem();
                        string[] cells = Cells(line);
                        for (int j = 0; j < cells.Length && j < rowsOf.Columns.Count; j++)
                            row[j] = BlockPropertiesTableRowCollection.Value(rowsOf.Columns[j].Parameter.DataType, cells[j]);
                        break;
                    default:
                        throw new FormatException("unknown block editor record: " + line);
                }
            }
            AcAeNetServices.EditedGraph = graph.ObjectId;
            db.SetSystemVariable("BLOCKEDITOR", (short)1);
            return null;
        }

        /// <summary>The block properties table of the edited block through the plug-in's callback.</summary>
        [LispFunction("btable")]
        public static object PropertiesTable(ResultBuffer args)
        {
            if (AcAeNetServices.EditedGraph.IsNull || AcAeNetServices.BTableDialogProc == null)
                return null;
            var graph = (EvalGraph)AcAeNetServices.EditedGraph.Database.GetObject(AcAeNetServices.EditedGraph);
            ObjectId table = graph.Nodes.Values.FirstOrDefault(id => id.Database.GetObject(id) is BlockPropertiesTable);
            return !table.IsNull && AcAeNetServices.BTableDialogProc(table) ? "T" : null;
        }

        private static string[] Cells(string line) => line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Split('|').Select(c => c == "-" ? "" : c).ToArray();

        private static DBObject Node(EvalGraph graph, uint node) => graph.ObjectId.Database.GetObject(graph.Nodes[node]);

        /// <summary>Puts the object into the drawing as a node of the graph (node 0: the next free id).</summary>
        internal static ObjectId AddNode(EvalGraph graph, DBObject obj, uint node)
        {
            if (node == 0)
                node = graph.Nodes.Count == 0 ? 1 : graph.Nodes.Keys.Max() + 1;
            obj.OwnerId = graph.ObjectId;
            graph.Nodes[node] = graph.ObjectId.Database.AddObject(obj, 0);
            return obj.ObjectId;
        }
    }
}
