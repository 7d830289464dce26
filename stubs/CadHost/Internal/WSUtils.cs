// Stand-in for the CAD system: its web services sign-in (a sign-in service, not rebuilt). The user who
// is signed in, and the server (Staging or Production) that the host's web services use, are settings
// under HKEY_CURRENT_USER\Software\CadHost\WebServices: LoginUserName (none: not signed in) and Server
// (Production when unset). The token that the sign-in would hand out is made from the user's name.
// Login signs in the user of the session, until the host ends, when no one is signed in.
using Microsoft.Win32;

namespace Autodesk.AutoCAD.Internal
{
    public static class WSUtils
    {
        public enum Server
        {
            Staging,
            Production
        }

        private static string signedIn;

        private static string Setting(string name)
        {
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\CadHost\WebServices"))
                return key?.GetValue(name) as string;
        }

        public static bool IsLoggedIn()
        {
            return !string.IsNullOrEmpty(GetLoginUserName());
        }

        /// <summary>The signed-in user's name; null when no one is signed in.</summary>
        public static string GetLoginUserName()
        {
            return Setting("LoginUserName") ?? signedIn;
        }

        public static Server GetServer()
        {
            return Setting("Server") == "Staging" ? Server.Staging : Server.Production;
        }

        /// <summary>The OAuth 2 token for the scopes; null when no one is signed in.</summary>
        public static string GetO2tk(string scope)
        {
            return IsLoggedIn() ? "o2tk." + GetLoginUserName() : null;
        }

        public static bool IsLoginValid() => IsLoggedIn();

        /// <summary>Signs in: with no one signed in, the user of the session, until the host ends.</summary>
        public static bool Login()
        {
            if (!IsLoggedIn())
                signedIn = System.Environment.UserName;
            return true;
        }
    }
}
