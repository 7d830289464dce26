/*
 * Hooks cloud collaboration into AutoCAD: on load it hands the collaboration layer the Proxy
 * defined below and subscribes to three notifier events, and on unload it shuts the layer down. Of
 * those events, desktop connector errors and lock-state changes open dialogs, while cloud file
 * opens are received and ignored. Proxy flattens each waypoint's typed attributes into strings and
 * forwards them to CipUtils. It also maps a JS callback index to a script function name.
 */
using System;
using System.Collections.Generic;
using System.Runtime.Versioning;
using System.Windows;
using System.Windows.Interop;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using CollaborationInterop;
using CollaborationUtils;


namespace AppHomeInterop
{
    public class ExtensionApplication : IExtensionApplication
    {
        public void Initialize()
        {
            CloudCollaboration.Initialize(new AppHomeInterop.Proxy());

            EventNotifier.Instance.DesktopConnectorError += Collaboration_DesktopConnectorError;
            EventNotifier.Instance.FileLockStateChanged += Collaboration_FileLockStateChanged;
            EventNotifier.Instance.CloudFileOpen += new EventNotifier.CloudFileOpenEventHandler(Collaboration_CloudFileOpen);
        }

        public void Terminate()
        {
            CloudCollaboration.Terminate();
        }

        private void Collaboration_DesktopConnectorError(DesktopConnectorErrorArgs e)
        {
            SharedUI.ShowDesktopConnectorErrorDialog(e.Availablility);
        }

        private void Collaboration_FileLockStateChanged(FileLockStateEventArgs e)
        {
            switch(e.State)
            {
                // The "locked by others" dialog appears only while DC document support is off;
                // with it on, this state shows nothing here.
                case FileLockState.CloudLockByOthers:
                    if (!DcCloudCollaboration.isDCDocSupportEnabled)
                    {
                        SharedUI.ShowDialogLockByOthers(e.FilePath, e.LockOwner, e.LockTime);
                    }
                    break;

                // A failed lock and a file not yet locked share one error dialog; LocalFile,
                // CloudLockByMe and the other states fall to default and show none.
                case FileLockState.CloudLockFail:
                case FileLockState.CloudNotLocked:
                    SharedUI.ShowDialogLockError(e.FilePath);
                    break;

                default:
                    break;
            }
        }

        private void Collaboration_CloudFileOpen(object sender, CloudFileEventArgs e)
        {

        }

    }

    public class Proxy : IProxy
    {
        /// <summary>
        /// Keys are built as waypoint name, a dot, then attribute name, so a waypoint "Open" with
        /// bool attribute "isCloud" set to true yields "Open.isCloud" → "True". Only string, bool
        /// and int attributes are copied, and any other type is dropped. The source keys are
        /// unique, so Add cannot hit a duplicate. Any exception is swallowed, which loses the
        /// waypoint without reaching the caller.
        /// </summary>
        public override void WayPointReached(AdpWaypoint wp)
        {
            try
            {
                Dictionary<string, string> attributes = new Dictionary<string, string>();
                foreach (string name in wp.Attributes.Keys)
                {
                    string key = wp.Name + '.' + name;
                    if (wp.isAttribute<string>(name))
                    {
                        string value = wp.getAttributeValue<string>(name);
                        attributes.Add(key, value);
                    }
                    else if (wp.isAttribute<bool>(name))
                    {
                        bool value = wp.getAttributeValue<bool>(name);
                        attributes.Add(key, value.ToString());
                    }
                    else if (wp.isAttribute<int>(name))
                    {
                        int value = wp.getAttributeValue<int>(name);
                        attributes.Add(key, value.ToString());
                    }
                }
                
                // When CipUtils is not operational, the attributes just built are discarded.
                if(CipUtils.Instance().IsOperational())
                {
                    CipUtils.Instance().WaypointReachedWithAttributes(wp.Name, null, attributes);
                }
            }
            catch (System.Exception)
            {

            }
        }

        public override CollaborationUtils.ErrorInfo GetErrorInfo(CollaborationUtils.ReturnCode errorCode)
        {
            // Returns null for every error code.
            return null;
        }

        public override string GetJSCallbackFuncName(JSCallbackIndex index)
        {
            // HomePageActivated is the only index with a function name; every other index gets an
            // empty string.
            if (index == JSCallbackIndex.HomePageActivated)
            {
                return "acad_home.homePageActivated";
            }

            return String.Empty;
        }
    }
}
