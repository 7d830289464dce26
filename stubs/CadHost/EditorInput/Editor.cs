// Stand-in for the CAD system: the command line of a document. Messages go to the host's output
// (standard output when run from the command line); answers to prompts come from its input (standard
// input), one a line, and are echoed after the prompt as a script's are. An empty line takes the
// default (or none); the end of the input cancels. Points are typed "x,y[,z]"; entities are picked by
// their handle (hexadecimal), a nested one by the path of handles from model space, "50>61". Before
// a pick the cursor rests on the entity: the point monitors run and their tooltip is shown.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class Editor
    {
        private readonly TextReader input;
        private readonly TextWriter output;

        internal Editor(TextReader input, TextWriter output)
        {
            this.input = input;
            this.output = output;
        }

        public event PointMonitorEventHandler PointMonitor;

        public void WriteMessage(string message, params object[] parameter)
        {
            output.Write(parameter == null || parameter.Length == 0 ? message : string.Format(message, parameter));
            output.Flush();
        }

        private string Ask(string prompt)
        {
            WriteMessage(prompt);
            string answer = input.ReadLine();
            output.WriteLine(answer ?? "*Cancel*");
            return answer?.Trim();
        }

        public PromptResult GetKeywords(PromptKeywordOptions options)
        {
            string def = options.Keywords.Default;
            while (true)
            {
                string answer = Ask(options.Message + (string.IsNullOrEmpty(def) ? "" : " <" + def + ">") + ": ");
                if (answer == null)
                    return new PromptResult(PromptStatus.Cancel, null);
                if (answer.Length == 0)
                    return string.IsNullOrEmpty(def) ? new PromptResult(PromptStatus.None, "") : new PromptResult(PromptStatus.OK, def);
                string keyword = options.Keywords.Match(answer);
                if (keyword != null)
                    return new PromptResult(PromptStatus.OK, keyword);
                WriteMessage("\nInvalid option keyword.");
            }
        }

        /// <summary>The objects selected before the command (the pickfirst set); set by the host's context menu.</summary>
        internal ObjectId[] Implied { get; set; } = new ObjectId[0];

        public PromptSelectionResult SelectImplied()
        {
            return Implied.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(Implied));
        }

        /// <summary>The pickfirst set when there is one (it is then cleared), else a selection prompt.</summary>
        public PromptSelectionResult GetSelection()
        {
            PromptSelectionResult implied = SelectImplied();
            Implied = new ObjectId[0];
            return implied.Status == PromptStatus.OK ? implied : GetSelection(new PromptSelectionOptions());
        }

        public PromptSelectionResult GetSelection(PromptSelectionOptions options, SelectionFilter filter)
        {
            return GetSelection(options);
        }

        /// <summary>Drags the jig's entity: the point that places it is typed.</summary>
        public PromptResult Drag(EntityJig jig)
        {
            return new PromptResult(jig.Run(this), null);
        }

        public PromptResult GetString(PromptStringOptions options)
        {
            string answer = Ask(options.Message + (string.IsNullOrEmpty(options.DefaultValue) ? "" : " <" + options.DefaultValue + ">") + ": ");
            if (answer == null)
                return new PromptResult(PromptStatus.Cancel, null);
            return new PromptResult(PromptStatus.OK, answer.Length == 0 ? options.DefaultValue : answer);
        }

        public PromptResult GetString(string message)
        {
            string answer = Ask(message + ": ");
            return answer == null ? new PromptResult(PromptStatus.Cancel, null) : new PromptResult(PromptStatus.OK, answer);
        }

        public PromptPointResult GetPoint(string message)
        {
            while (true)
            {
                string answer = Ask(message + ": ");
                if (answer == null)
                    return new PromptPointResult(PromptStatus.Cancel, Point3d.Origin);
                if (answer.Length == 0)
                    return new PromptPointResult(PromptStatus.None, Point3d.Origin);
                if (Point3d.TryParse(answer, out Point3d point))
                    return new PromptPointResult(PromptStatus.OK, point);
                WriteMessage("\nInvalid point.");
            }
        }

        public PromptSelectionResult GetSelection(PromptSelectionOptions options)
        {
            while (true)
            {
                string answer = Ask(string.IsNullOrEmpty(options.MessageForAdding) ? "\nSelect objects: " : options.MessageForAdding + ": ");
                if (answer == null)
                    return new PromptSelectionResult(PromptStatus.Cancel, null);
                if (answer.Length == 0)
                    return new PromptSelectionResult(PromptStatus.Error, null);
                var picks = answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(h => Pick(h)).ToList();
                if (options.SingleOnly)
                    picks = picks.Take(1).ToList();
                if (picks.All(p => p != null))
                {
                    WriteMessage(picks.Count + " found\n");
                    return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(picks.Select(p => p[0]).ToArray()));
                }
                WriteMessage("*Invalid selection*\n");
            }
        }

        public PromptNestedEntityResult GetNestedEntity(string message)
        {
            while (true)
            {
                string answer = Ask(message + ": ");
                if (answer == null)
                    return new PromptNestedEntityResult(PromptStatus.Cancel, ObjectId.Null, new ObjectId[0]);
                if (answer.Length == 0)
                    return new PromptNestedEntityResult(PromptStatus.None, ObjectId.Null, new ObjectId[0]);
                ObjectId[] path = Pick(answer);
                if (path != null)
                    return new PromptNestedEntityResult(PromptStatus.OK, path[path.Length - 1], path.Take(path.Length - 1).Reverse().ToArray());
                WriteMessage("*Invalid selection*\n");
            }
        }

        /// <summary>The path (outermost first) that "h1>h2>..." names: an entity of model space, then each an entity
        /// of the block that the one before inserts; null when there is none. The point monitors see it first.</summary>
        private ObjectId[] Pick(string handles)
        {
            Database db = HostApplicationServices.WorkingDatabase;
            var path = new List<ObjectId>();
            ObjectId space = db.CurrentSpaceId;
            foreach (string text in handles.Split('>'))
            {
                if (!long.TryParse(text.Trim(), System.Globalization.NumberStyles.HexNumber, null, out long h))
                    return null;
                ObjectId id = ((BlockTableRecord)db.GetObject(space)).FirstOrDefault(e => e.Handle.Value == h);
                if (id.IsNull)
                    return null;
                path.Add(id);
                space = db.GetObject(id) is BlockReference r ? r.BlockTableRecord : ObjectId.Null;
                if (space.IsNull && path.Count < handles.Split('>').Length)
                    return null;
            }
            var e2 = new PointMonitorEventArgs(new InputPointContext(new[] { new FullSubentityPath(path.ToArray(), new SubentityId()) }));
            PointMonitor?.Invoke(this, e2);
            if (e2.ToolTipText.Length > 0)
                WriteMessage("[tooltip: " + e2.ToolTipText + "]\n");
            return path.ToArray();
        }

        /// <summary>There is no screen to regenerate.</summary>
        public void Regen()
        {
        }

        /// <summary>There is no screen to update.</summary>
        public void UpdateScreen()
        {
        }
    }
}
