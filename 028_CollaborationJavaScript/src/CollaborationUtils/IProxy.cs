/*
 * Gives the collaboration code one replaceable hook object for reporting waypoints and looking up
 * waypoint names, attribute names, callback names, error details, reference files and a process
 * name. Proxy.Instance hands out a shared IProxy, creating a DefaultProxy on first read, which
 * ignores every waypoint, unless a caller has assigned another implementation first.
 */
using Autodesk.AutoCAD.DatabaseServices;
using System.Collections.Generic;

namespace CollaborationUtils {

    public abstract class IProxy {
        public abstract void WayPointReached(AdpWaypoint wp);
        public virtual string GetWaypointName(WaypointNames wp) {
            return wp.ToString();
        }
        public virtual string GetWaypointAttributeName(WaypointAttributes attr) {
            return attr.ToString();
        }
        /// <summary>
        /// The base versions return an empty string, null error info and an empty list, so callers
        /// get those values when a subclass does not override them.
        /// </summary>
        public virtual string GetJSCallbackFuncName(JSCallbackIndex index) {
            return string.Empty;
        }
        public virtual ErrorInfo GetErrorInfo(ReturnCode errorCode) {
            return null;
        }
        public virtual List<string> GetReferenceFiles(Database db) {
            return new List<string>();
        }
        public virtual string GetAltenateProcessName() {
            return "Autodesk Civil 3D Collaboration Component";
        }
    }

    public class DefaultProxy : IProxy {
        public override void WayPointReached(AdpWaypoint wp) {
            // skip
        }
    }

    public static class Proxy {

        private static IProxy _instance;

        public static IProxy Instance {
            get {
                if (_instance == null) {
                    _instance = new DefaultProxy();
                }
                return _instance;
            }
            set {
                // Assigning null makes the next read create a fresh DefaultProxy.
                _instance = value;
            }
        }
    }
}
