using System;
using System.Text;
using System.Diagnostics;
using System.Threading;
using System.Security.Principal;
using System.Net;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// End point description.  A end point is minimum distinguisher between 
    /// any two objects which are executing different licensing capabilities.  
    /// An end point object has a 1:1 relationship with the windows c sharp 
    /// process that is actively executing against a license.
    /// </summary>
    public class SALicSession
    {
        #region New SAL host key format
        private string _hostKey;
        // when using this key, the current process does not individually have
        // a session id that is different from its parent process.
    
        string _machineName;
        // If the user or app did not specify a machine name (local), we use
        // the name which DNS resolves the local host to.
        // if that is unavailable, we use the machine host name.
    
        long _sessionId;
        // windows session id (generally not used other than merging of clients)
        // generally zero

        long _instanceId;
        bool _merge;
        string _user = string.Empty;
        string _sharedId = string.Empty;

        static private int? _currentProcessSessionId;
        static private int CurrentProcessSessionId
        {
            get
            {
                if (_currentProcessSessionId == null)
                {
                    EventWaitHandle waithandle = new EventWaitHandle(
                        false,
                        EventResetMode.ManualReset);

                    ThreadPool.QueueUserWorkItem(param0 =>
                    {
                        _currentProcessSessionId = Process.GetCurrentProcess().SessionId;
                        waithandle.Set();
                    });

                    waithandle.WaitOne();
                }

                return _currentProcessSessionId.Value;
            }
        }

        static string _hostName;
        static string HostName
        {
            get
            {
                if (string.IsNullOrEmpty(_hostName))
                {
                    try
                    {
                        _hostName = Dns.GetHostEntry(
                            string.Empty).HostName;
                    }
                    catch (Exception)
                    {
                        _hostName = Dns.GetHostName();
                    }
                }

                return _hostName;
            }
        }

        public SALicSession(string hostKey)
        {
            _hostKey = hostKey;

            string[] oItems = hostKey.Split(':');

            _machineName = oItems[0];

            if (oItems.Length > 1)
                long.TryParse(oItems[1], out _sessionId);

            if (oItems.Length > 2)
                long.TryParse(oItems[2], out _instanceId);

            if (oItems.Length > 3)
                _merge = oItems[3].Equals("Merge");

            if (oItems.Length > 4)
                _sharedId = oItems[4];

            if (oItems.Length > 5)
                _user = oItems[5];
        }

        public SALicSession(
            string machine,
            long windowsSessionId,
            long instance,
            bool isMerge,
            string sharedId,
            string userId)
        {
            _machineName = machine;
            _sessionId = windowsSessionId;
            _instanceId = instance;
            _merge = isMerge;
            _sharedId = sharedId;
            _user = userId;

            StringBuilder oBuilder = new StringBuilder();

            oBuilder.Append(machine);
            oBuilder.Append(":");
            oBuilder.Append(windowsSessionId);
            oBuilder.Append(":");
            oBuilder.Append(instance);
            oBuilder.Append(":");
            oBuilder.Append(isMerge ? "Merge" : "");
            oBuilder.Append(":");
            oBuilder.Append(sharedId);
            oBuilder.Append(":");
            oBuilder.Append(userId);

            _hostKey = oBuilder.ToString();
        }

        public string MachineName
        {
            get { return _machineName; }
        }

        public long SessionID
        {
            get { return _sessionId; }
        }

        public long InstanceID
        {
            get { return _instanceId; }
        }

        public bool IsMerge
        {
            get { return _merge; }
        }

        public string User
        {
            get { return _user; }
        }

        public string ClusterID
        {
            get { return _sharedId; }
        }

        public override string ToString()
        {
            string uniqueKey = !string.IsNullOrEmpty(ClusterID) ? ClusterID : _hostKey;

            return uniqueKey;
        }

        internal string HostKey
        {
            get { return _hostKey; }
        }

        internal static string BuildHostKey(string sharedId, string user)
        {
            string strMerge = string.Empty;

            // only merge inside sessions for Vista or above
            if(IsWindowsVistaOrAbove())
                strMerge = "Merge";

            string strKey = string.Format("{0}:{1}:{2}:{3}:{4}:{5}",
                HostName,
                CurrentProcessSessionId,
                0,
                strMerge,
                sharedId,
                user);

            return strKey;
        }
        
        public static string BuildHostKey()
        {
            return BuildHostKey(string.Empty, string.Empty);
        }

        public static string BuildUserHostKey(string user)
        {
            return BuildHostKey(string.Empty, user);
        }

        public static string BuildSharedHostKey(string strClusterID)
        {
            return BuildHostKey(strClusterID, string.Empty);
        }

        private static bool IsWindowsVistaOrAbove()
        {
            return Environment.OSVersion.Platform == PlatformID.Win32NT
                && Environment.OSVersion.Version.Major >= 6;
        }
        #endregion
    }
}
