// Stand-in for the CAD system: the InfoCenter's balloons (no window): a balloon is written to the
// command line and kept, so that the INFOCENTER command can click it (see InfoCenterToolBar).
using System;
using System.Collections.Generic;

namespace Autodesk.Private.InfoCenter
{
    public class PaletteMgr
    {
        internal List<(string title, BalloonFunctionClickedEventHandler click)> Balloons { get; } = new List<(string, BalloonFunctionClickedEventHandler)>();

        public void ShowBalloon(string id, string category, string title, string detail, string action, BalloonFunctionClickedEventHandler clicked)
        {
            Balloons.Add((title, clicked));
            Autodesk.Internal.InfoCenter.InfoCenterToolBar.Show("[balloon " + Balloons.Count + "] " + title + " - " + detail + (action == null ? "" : " (" + action + ")"));
        }
    }
}
