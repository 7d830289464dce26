using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Threading;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.WebServices.CloudRender.Data;

namespace Autodesk.AutoCAD.WebServices.CloudRender.Commands
{
    /// <summary>
    /// The RENDERONLINE command: renders named views of the current drawing online. The drawing must
    /// hold a 3D object and a named view; the views are chosen on the command line. The drawing is
    /// saved first where it has changed (FileSaveImp), then RenderJobManager runs the job in the
    /// background and the command line follows its stages.
    /// </summary>
    public class RenderOnlineCommand
    {
        /// <summary>The dispatcher of the thread that runs the commands, where the job queues its host calls.</summary>
        public static Dispatcher MainThreadDispatcher { get; private set; }

        [CommandMethod("AcCloudRender", "RENDERONLINE", "RENDERONLINE", CommandFlags.Modal)]
        public void RenderOnline()
        {
            MainThreadDispatcher = Dispatcher.CurrentDispatcher;
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Editor ed = doc.Editor;

            if (!doc.Has3DObject())
            {
                ed.WriteMessage("\n" + LocalResources.Error_No3DObject + "\n");
                return;
            }
            IList<string> viewNames = doc.GetViewNames();
            if (viewNames.Count == 0)
            {
                ed.WriteMessage("\n" + LocalResources.Error_NoView + "\n");
                return;
            }

            IList<string> views = null;
            while (views == null)
            {
                PromptResult answer = ed.GetString("\n" + LocalResources.RenderSettingDialog_ModelView_Label + " (" + string.Join(", ", viewNames) + ") <" + LocalResources.RenderView_AllViews + ">");
                if (answer.Status != PromptStatus.OK)
                {
                    return;
                }
                var names = answer.StringResult.Split(',').Select(n => n.Trim()).Where(n => n.Length > 0).ToList();
                string unknown = names.FirstOrDefault(n => !viewNames.Contains(n, StringComparer.OrdinalIgnoreCase));
                if (unknown != null)
                {
                    ed.WriteMessage("\nNo view named \"" + unknown + "\".");
                }
                else
                {
                    views = names.Count == 0 ? viewNames : names.Select(n => viewNames.First(v => v.Equals(n, StringComparison.OrdinalIgnoreCase))).Distinct().ToList();
                }
            }

            var notify = new PromptKeywordOptions("\n" + LocalResources.RenderSetting_NotifyByEmail_Label + " [Yes/No]", "Yes No");
            notify.Keywords.Default = "No";
            PromptResult notifyAnswer = ed.GetKeywords(notify);
            if (notifyAnswer.Status != PromptStatus.OK)
            {
                return;
            }

            var job = new RenderJob
            {
                Setting = new RenderJobSetting { Views = views, NotifyByEmail = notifyAnswer.StringResult == "Yes" },
                ShouldShowErrorNotification = true
            };
            job.PropertyChanged += (s, e) =>
            {
                if (e.PropertyName == nameof(RenderJob.Status))
                {
                    string text = "\nCloud Render " + (job.Name ?? doc.Name) + ": " + job.Status + (job.Exception == null ? "" : " (" + job.Exception.Message + ")") + "\n";
                    MainThreadDispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(() => ed.WriteMessage(text)));
                }
            };

            new FileSaveImp(doc, saved =>
            {
                if (saved)
                {
                    RenderJobManager.Current.BeginStartRenderJob(doc, job);
                }
            }).SaveFile();
        }
    }
}
