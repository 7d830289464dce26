// Stand-in for the CAD system's action recorder module: a macro's file (.actmx): plain XML of the macro's settings and nodes.
using System;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace Autodesk.AutoCAD.MacroRecorder
{
    internal static class MacroFile
    {
        internal static void Write(IMacroNode macro, string path)
        {
            var root = new XElement("Macro",
                new XAttribute("Name", macro.Name),
                new XAttribute("Description", macro.MacroDescription ?? ""),
                new XAttribute("RestoreViewAtInput", macro.RestoreViewAtInput),
                new XAttribute("RestoreViewAfterPlayback", macro.RestoreViewAfterPlayback),
                new XAttribute("CheckInconsistency", macro.CheckInconsistency));
            foreach (INode node in macro.Children)
            {
                if (node is CommandNode command)
                    root.Add(new XElement("Command", new XAttribute("Name", command.GlobalName), new XAttribute("Paused", command.Paused)));
                else if (node is UserMessageNode message)
                    root.Add(new XElement("UserMessage", message.Message));
                else if (node is GetBasePointNode point)
                    root.Add(new XElement("BasePoint", FormattableString.Invariant($"{point.Value.X},{point.Value.Y},{point.Value.Z}")));
            }
            new XDocument(root).Save(path);
        }

        internal static MacroNode Read(string path, string name)
        {
            XElement root = XDocument.Load(path).Root;
            var macro = new MacroNode(name)
            {
                MacroDescription = (string)root.Attribute("Description") ?? "",
                RestoreViewAtInput = (bool?)root.Attribute("RestoreViewAtInput") ?? true,
                RestoreViewAfterPlayback = (bool?)root.Attribute("RestoreViewAfterPlayback") ?? false,
                CheckInconsistency = (bool?)root.Attribute("CheckInconsistency") ?? true,
            };
            foreach (XElement e in root.Elements())
            {
                if (e.Name == "Command")
                    macro.Children.Add(new CommandNode((string)e.Attribute("Name")) { Paused = (bool?)e.Attribute("Paused") ?? false });
                else if (e.Name == "UserMessage")
                    macro.Children.Add(new UserMessageNode { Message = e.Value });
                else if (e.Name == "BasePoint")
                {
                    double[] xyz = e.Value.Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
                    macro.Children.Add(new GetBasePointNode(new Autodesk.AutoCAD.Geometry.Point3d(xyz[0], xyz[1], xyz[2])));
                }
            }
            return macro;
        }
    }
}
