// Stand-in for the CAD system: the user's sign-in to the maker's online services (a sign-in service,
// not rebuilt): the user of the session is signed in, and signing in again succeeds.
namespace Autodesk.AutoCAD.Internal
{
    public static class WSUtils
    {
        private static bool loggedIn = true;

        public static bool IsLoggedIn() => loggedIn;

        public static bool IsLoginValid() => loggedIn;

        public static bool Login()
        {
            loggedIn = true;
            return true;
        }
    }
}
