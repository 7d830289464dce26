// Stand-in for the CAD system's action recorder module: its helpers: the macro tree, base points, and sending a command line.
using System;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public static class Util
    {
        public static INode GetRootNode(INode node)
        {
            while (node?.Parent != null)
                node = node.Parent;
            return node;
        }

        public static INode FindNextSibling(INode node)
        {
            int i = node.Parent?.Children.IndexOf(node) ?? -1;
            return i >= 0 && i + 1 < node.Parent.Children.Count ? node.Parent.Children[i + 1] : null;
        }

        public static INode FindPreviousSibling(INode node)
        {
            int i = node.Parent?.Children.IndexOf(node) ?? -1;
            return i > 0 ? node.Parent.Children[i - 1] : null;
        }

        /// <summary>Records a base point in the macro being recorded.</summary>
        public static void AddBasePointNode(Point3d point)
        {
            var recorder = (Recorder)RecorderServices.Instance().GetDocumentData().MacroRecorder;
            recorder.Add(new GetBasePointNode(point));
        }

        public static void InsertBasePointNode(Point3d point, INode parent, int index)
        {
            parent.Children.Insert(index, new GetBasePointNode(point));
        }

        /// <summary>
        /// Runs the text as typed on the command line: each line a command ("_" and "'" dropped), a
        /// macro's name plays the macro.
        /// </summary>
        public static ErrorStatus SendStringToExecuteHelper(Document document, string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            foreach (string line in command.Split(new[] { '\n', '\r' }, StringSplitOptions.RemoveEmptyEntries).Select(l => l.Trim().TrimStart('\'')))
            {
                try
                {
                    document.Editor.Command(line);
                }
                catch (Autodesk.AutoCAD.Runtime.Exception ex)
                {
                    return ex.ErrorStatus;
                }
            }
            return ErrorStatus.OK;
        }
    }
}
