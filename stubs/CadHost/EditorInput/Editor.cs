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

        /// <summary>The pick-first set: there is none before a command here.</summary>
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
            // 'NAME runs that command transparently; then the prompt asks again.
            if (answer != null && answer.Trim().StartsWith("'") && CadHost.Runner.RunCommand(answer.Trim().Substring(1), true))
                return Ask(prompt);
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

        /// <summary>The objects selected before the command (the pickfirst set); set by the host's context menu and SetImpliedSelection.</summary>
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

        public PromptResult GetString(string message)
        {
            string answer = Ask(message + ": ");
            return answer == null ? new PromptResult(PromptStatus.Cancel, null) : new PromptResult(PromptStatus.OK, answer);
        }

        public PromptPointResult GetPoint(string message)
        {
            return GetPoint(new PromptPointOptions(message) { AllowNone = true });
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
                string keyword = options.Keywords.Match(answer);
                if (keyword != null || !answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).All(h => long.TryParse(h.Split('>')[0], System.Globalization.NumberStyles.HexNumber, null, out _)))
                {
                    // A keyword or other text: its handler runs, and the prompt goes on (with what the handler added).
                    var e = new SelectionTextInputEventArgs(keyword ?? answer);
                    if (keyword != null)
                        options.OnKeywordInput(e);
                    else if (!options.OnUnknownInput(e) || e.ErrorMessage == null)
                        WriteMessage("*Invalid selection*\n");
                    if (!string.IsNullOrEmpty(e.ErrorMessage))
                        WriteMessage(e.ErrorMessage + "\n");
                    if (e.Added.Count > 0)
                        return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(e.Added.ToArray()));
                    continue;
                }
                var picks = answer.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(h => Pick(h)).ToList();
                if (options.SingleOnly)
                    picks = picks.Take(1).ToList();
                if (picks.All(p => p != null))
                {
                    var ids = picks.Select(p => p[0]).ToList();
                    if (SelectionAdded != null)
                    {
                        var added = new SelectionAddedEventArgs(ids.ToArray());
                        SelectionAdded(this, added);
                        ids = ids.Where((id, i) => !added.Removed.Contains(i)).ToList();
                    }
                    if (options.RejectObjectsOnLockedLayers)
                    {
                        int locked = ids.RemoveAll(id => ((LayerTableRecord)id.Database.GetObject(((Entity)id.Database.GetObject(id)).LayerId)).IsLocked);
                        if (locked > 0)
                            WriteMessage(locked + " were on a locked layer.\n");
                    }
                    WriteMessage(ids.Count + " found\n");
                    if (ids.Count == 0)
                        continue;
                    return new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids.ToArray()));
                }
                WriteMessage("*Invalid selection*\n");
            }
        }

        public PromptNestedEntityResult GetNestedEntity(string message)
        {
            return GetNestedEntity(new PromptNestedEntityOptions(message) { AllowNone = true });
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
            if (Rollover != null)
            {
                var over = new RolloverEventArgs(new FullSubentityPath(path.ToArray(), new SubentityId()));
                Rollover(this, over);
            }
            var e2 = new PointMonitorEventArgs(new InputPointContext(new[] { new FullSubentityPath(path.ToArray(), new SubentityId()) }));
            PointMonitor?.Invoke(this, e2);
            if (e2.ToolTipText.Length > 0)
                WriteMessage("[tooltip: " + e2.ToolTipText + "]\n");
            return path.ToArray();
        }

        /// <summary>All entities of model space and paper space that pass the filter; Error when there are none.</summary>
        public PromptSelectionResult SelectAll(SelectionFilter filter)
        {
            Database db = HostApplicationServices.WorkingDatabase;
            var ids = new[] { BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace }
                .SelectMany(name => (BlockTableRecord)db.GetObject(((BlockTable)db.GetObject(db.BlockTableId))[name]))
                .Where(id => db.GetObject(id) is Entity e && !e.IsErased && !(e is Viewport) && (filter == null || filter.Accepts(e))).ToArray();
            return ids.Length == 0 ? new PromptSelectionResult(PromptStatus.Error, null) : new PromptSelectionResult(PromptStatus.OK, new SelectionSet(ids));
        }

        public PromptEntityResult GetEntity(string message)
        {
            return GetEntity(new PromptEntityOptions(message));
        }

        /// <summary>One entity of the current space by its handle, or a keyword.</summary>
        public PromptEntityResult GetEntity(PromptEntityOptions options)
        {
            while (true)
            {
                string answer = Ask(Message(options));
                if (answer == null)
                    return new PromptEntityResult(PromptStatus.Cancel, ObjectId.Null, null);
                if (answer.Length == 0)
                    return new PromptEntityResult(options.AllowNone ? PromptStatus.None : PromptStatus.Error, ObjectId.Null, "");
                string keyword = options.Keywords.Match(answer);
                if (keyword != null)
                    return new PromptEntityResult(PromptStatus.Keyword, ObjectId.Null, keyword);
                ObjectId[] path = answer.Contains(">") ? null : Pick(answer);
                if (path == null)
                    WriteMessage("*Invalid selection*\n");
                else if (!options.AllowObjectOnLockedLayer && ((LayerTableRecord)path[0].Database.GetObject(((Entity)path[0].Database.GetObject(path[0])).LayerId)).IsLocked)
                    WriteMessage("Object is on a locked layer.\n");
                else
                    return new PromptEntityResult(PromptStatus.OK, path[0], null);
            }
        }

        /// <summary>An entity, also one nested in block references ("50>61"), or a keyword.</summary>
        public PromptNestedEntityResult GetNestedEntity(PromptNestedEntityOptions options)
        {
            while (true)
            {
                string answer = Ask(Message(options));
                if (answer == null)
                    return new PromptNestedEntityResult(PromptStatus.Cancel, ObjectId.Null, new ObjectId[0]);
                if (answer.Length == 0)
                    return new PromptNestedEntityResult(options.AllowNone ? PromptStatus.None : PromptStatus.Error, ObjectId.Null, new ObjectId[0], "");
                string keyword = options.Keywords.Match(answer);
                if (keyword != null)
                    return new PromptNestedEntityResult(PromptStatus.Keyword, ObjectId.Null, new ObjectId[0], keyword);
                ObjectId[] path = Pick(answer);
                if (path != null)
                    return new PromptNestedEntityResult(PromptStatus.OK, path[path.Length - 1], path.Take(path.Length - 1).Reverse().ToArray());
                WriteMessage("*Invalid selection*\n");
            }
        }

        public PromptResult GetKeywords(string message, params string[] globalKeywords)
        {
            return GetKeywords(new PromptKeywordOptions(message, string.Join(" ", globalKeywords)));
        }

        public PromptResult GetString(PromptStringOptions options)
        {
            string answer = Ask(Message(options, options.DefaultValue));
            if (answer == null)
                return new PromptResult(PromptStatus.Cancel, null);
            return new PromptResult(PromptStatus.OK, answer.Length == 0 && options.DefaultValue != null ? options.DefaultValue : answer);
        }

        public PromptIntegerResult GetInteger(PromptIntegerOptions options)
        {
            while (true)
            {
                string answer = Ask(Message(options, options.UseDefaultValue ? options.DefaultValue.ToString() : null));
                if (answer == null)
                    return new PromptIntegerResult(PromptStatus.Cancel, 0, null);
                if (answer.Length == 0 && (options.UseDefaultValue || options.AllowNone))
                    return new PromptIntegerResult(options.UseDefaultValue ? PromptStatus.OK : PromptStatus.None, options.DefaultValue, "");
                string keyword = options.Keywords.Match(answer);
                if (keyword != null)
                    return new PromptIntegerResult(PromptStatus.Keyword, 0, keyword);
                if (!int.TryParse(answer, out int value))
                    WriteMessage("\nRequires an integer value or option keyword.");
                else if (value < 0 && !options.AllowNegative || value < options.LowerLimit || value > options.UpperLimit)
                    WriteMessage("\nValue out of range.");
                else
                    return new PromptIntegerResult(PromptStatus.OK, value, answer);
            }
        }

        public PromptPointResult GetPoint(PromptPointOptions options)
        {
            while (true)
            {
                string answer = Ask(Message(options));
                if (answer == null)
                    return new PromptPointResult(PromptStatus.Cancel, Point3d.Origin);
                if (answer.Length == 0)
                    return new PromptPointResult(options.AllowNone ? PromptStatus.None : PromptStatus.Error, Point3d.Origin);
                string keyword = options.Keywords.Match(answer);
                if (keyword != null)
                    return new PromptPointResult(PromptStatus.Keyword, Point3d.Origin, keyword);
                if (Point3d.TryParse(answer, out Point3d point))
                    return new PromptPointResult(PromptStatus.OK, point);
                WriteMessage("\nInvalid point.");
            }
        }

        /// <summary>A file name typed on the command line (the host's file dialog).</summary>
        public PromptFileNameResult GetFileNameForOpen(PromptOpenFileOptions options)
        {
            string answer = Ask(Message(options));
            return answer == null || answer.Length == 0 ? new PromptFileNameResult(PromptStatus.Cancel, null) : new PromptFileNameResult(PromptStatus.OK, answer.Trim('"'));
        }

        /// <summary>A drag: the jig's sampler reads a point, the entity is updated once; the status is that of the point prompt.</summary>
        public PromptResult Drag(EntityJig jig)
        {
            var prompts = new JigPrompts(this);
            SamplerStatus status;
            do
                status = jig.Sampler(prompts);
            while (status == SamplerStatus.NoChange);
            if (status == SamplerStatus.Cancel)
                return new PromptResult(PromptStatus.Cancel, null);
            jig.Update();
            return new PromptResult(prompts.LastStatus, null);
        }

        /// <summary>The prompt's message, with the default that an empty answer takes, ending in ": ".</summary>
        private static string Message(PromptOptions options, string defaultValue = null)
        {
            string message = (options.Message ?? "").TrimEnd();
            if (message.EndsWith(":"))
                message = message.Substring(0, message.Length - 1);
            return message + (string.IsNullOrEmpty(defaultValue) ? "" : " <" + defaultValue + ">") + ": ";
        }

        public event RolloverEventHandler Rollover;

        /// <summary>Raised with the picks of a selection before they are added; a handler may take some out.</summary>
        public event SelectionAddedEventHandler SelectionAdded;

        /// <summary>Sets the pickfirst set to the objects; null or none clears it.</summary>
        public void SetImpliedSelection(ObjectId[] selectedObjects)
        {
            Implied = selectedObjects ?? new ObjectId[0];
        }

        public ViewTableRecord GetCurrentView()
        {
            return new ViewTableRecord();
        }

        public Document Document => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

        /// <summary>The version of the command being run: 1, that of a command typed on the command line.</summary>
        public int GetCommandVersion()
        {
            return 1;
        }

        /// <summary>True when prompts are to be answered on the command line rather than in dialogs (the command's command-line
        /// form, started with a leading '-'; CMDDIA 0, or FILEDIA 0 for files).</summary>
        public bool UseCommandLineInterface => CommandLineForm || (short)HostApplicationServices.WorkingDatabase.GetSystemVariable("CMDDIA") == 0
            || (short)HostApplicationServices.WorkingDatabase.GetSystemVariable("FILEDIA") == 0;

        /// <summary>The command runs in its command-line form.</summary>
        internal bool CommandLineForm { get; set; }

        /// <summary>The viewport of the paper layout that is current (CVPORT); none on the model tab.</summary>
        public ObjectId CurrentViewportObjectId
        {
            get
            {
                Database db = HostApplicationServices.WorkingDatabase;
                if (db.TileMode)
                    return ObjectId.Null;
                short number = (short)db.GetSystemVariable("CVPORT");
                return db.GetViewports(false).Cast<ObjectId>().FirstOrDefault(id => ((Viewport)db.GetObject(id)).Number == number);
            }
        }

        /// <summary>In the paper layout: makes the first viewport that is on current, so that model space is worked in.</summary>
        public void SwitchToModelSpace()
        {
            Database db = HostApplicationServices.WorkingDatabase;
            if (db.TileMode)
                return;
            Viewport v = db.GetViewports(false).Cast<ObjectId>().Select(id => (Viewport)db.GetObject(id)).FirstOrDefault(p => p.Number > 1 && p.On);
            if (v == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable);
            db.SetSystemVariable("CVPORT", v.Number);
        }

        /// <summary>In the paper layout: makes the paper space view current.</summary>
        public void SwitchToPaperSpace()
        {
            Database db = HostApplicationServices.WorkingDatabase;
            if (db.TileMode)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable);
            db.SetSystemVariable("CVPORT", 1);
        }

        /// <summary>There is no screen to regenerate.</summary>
        public void Regen()
        {
        }

        /// <summary>There is no screen to update.</summary>
        public void UpdateScreen()
        {
        }
    
        /// <summary>The current user coordinate system (world, unless a command sets one).</summary>
        public Autodesk.AutoCAD.Geometry.Matrix3d CurrentUserCoordinateSystem { get; set; } = Autodesk.AutoCAD.Geometry.Matrix3d.Identity;

        /// <summary>The viewport that is current in the active document: in model space the *Active view, on a layout the viewport numbered CVPORT.</summary>
        public Autodesk.AutoCAD.DatabaseServices.ObjectId ActiveViewportId => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database.ActiveViewportId;

        /// <summary>Asks for the name of a file to write, on the command line; an empty answer keeps the suggested name
        /// (in the initial folder) unless the options' own name is empty; end of input cancels.</summary>
        public PromptFileNameResult GetFileNameForSave(PromptSaveFileOptions options)
        {
            string suggested = string.IsNullOrEmpty(options.InitialFileName) ? "" : System.IO.Path.Combine(options.InitialDirectory ?? "", options.InitialFileName + ".dwg");
            string answer = Ask(options.Message + (suggested.Length == 0 ? "" : " <" + suggested + ">") + ": ");
            if (answer == null)
                return new PromptFileNameResult(PromptStatus.Cancel, null);
            if (answer.Length == 0)
                return new PromptFileNameResult(PromptStatus.OK, suggested);
            return new PromptFileNameResult(PromptStatus.OK, answer.Trim('"'));
        }

        /// <summary>Runs the commands, each by its global name, as the command line does; their prompts read the input.</summary>
        public void Command(params object[] parameter)
        {
            foreach (object command in parameter)
            {
                WriteMessage("\nCommand: " + command + "\n");
                if (!CadHost.Runner.RunCommand(Convert.ToString(command), false))
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
            }
        }
    }
}
