// Stand-in for the CAD system: the InfoCenter toolbar (no window), made on the host's main thread for
// each run. The host command INFOCENTER opens the sign-in button's drop-down menu, lists its items and
// the balloons shown, and clicks the one whose number (M<n> a menu item, B<n> a balloon) is answered;
// an empty answer closes it.
using System;
using System.Linq;
using System.Windows.Threading;
using Autodesk.Private.InfoCenter;
using Autodesk.Windows;

namespace Autodesk.Internal.InfoCenter
{
    public class InfoCenterToolBar
    {
        public WebServicesLoginButton WebServicesLoginButton { get; } = new WebServicesLoginButton();

        /// <summary>The dispatcher of the host's main thread.</summary>
        public Dispatcher Dispatcher { get; } = Dispatcher.CurrentDispatcher;

        internal static void Show(string text)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n" + text + "\n");
        }

        internal bool Run(PaletteMgr palette, System.IO.TextWriter output)
        {
            var editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            if (!CadHost.Runner.Guard(output, WebServicesLoginButton.OpenDropDown))
                Show("; the drop-down menu did not open");
            var items = WebServicesLoginButton.Items.OfType<RibbonMenuItem>().ToList();
            for (int i = 0; i < items.Count; i++)
                Show("M" + (i + 1) + " " + items[i].Text);
            for (int i = 0; i < palette.Balloons.Count; i++)
                Show("B" + (i + 1) + " " + palette.Balloons[i].title);
            string answer = editor.GetString("Click [M<n>/B<n>]").StringResult;
            if (string.IsNullOrEmpty(answer))
                return true;
            if (answer.Length > 1 && int.TryParse(answer.Substring(1), out int n) && n >= 1)
            {
                if (char.ToUpperInvariant(answer[0]) == 'M' && n <= items.Count)
                {
                    items[n - 1].CommandHandler.Execute(items[n - 1]);
                    return true;
                }
                if (char.ToUpperInvariant(answer[0]) == 'B' && n <= palette.Balloons.Count)
                {
                    palette.Balloons[n - 1].click?.Invoke(palette.Balloons[n - 1].title, EventArgs.Empty);
                    return true;
                }
            }
            Show("No such item: " + answer);
            return false;
        }
    }
}
