/*
 * Supplies a display name for the running process, built once and cached in a static field shared
 * by all instances. The name comes from the main module's file description. If that fails, it
 * falls back to the process name with the failure message appended, and the result is cut to 128
 * characters.
 */
using System;

using System.Diagnostics;

namespace Galtarix.ObroVia
{
    class Application
    {
        //////////////////////////////////////////////////////////////////////////////
        // PRIVATE MEMBER VARIABLES //////////////////////////////////////////////////

        static string sm_strApplicationName = null;


        //////////////////////////////////////////////////////////////////////////////
        // PROPERTIES ////////////////////////////////////////////////////////////////

        internal string Name
        {
            get
            {
                // The cache is checked without the lock; a null result, such as a null file
                // description, leaves the field null so the next access builds it again.
                if (sm_strApplicationName == null)
                {
                    BuildApplicationName();
                }

                return sm_strApplicationName;
            }
        }


        //////////////////////////////////////////////////////////////////////////////
        // PROTECTED METHODS /////////////////////////////////////////////////////////

        static object sm_oLock = new object();

        protected void BuildApplicationName()
        {
            lock (sm_oLock)
            {
                try
                {
                    //
                    // First try getting the description,
                    Process proc = Process.GetCurrentProcess();
                    sm_strApplicationName = proc.MainModule.FileVersionInfo.FileDescription;
                }
                catch (Exception exc1)
                {
                    //
                    // If that didn't work, try just the process name
                    try
                    {
                        Process proc = Process.GetCurrentProcess();
                        sm_strApplicationName = proc.ProcessName;
                    }
                    catch (Exception)
                    {
                        //
                        // Ignore
                    }

                    // Runs even when the process-name fallback failed; the null field then
                    // concatenates as empty, so the name starts with the space and parenthesis.
                    // For example, process name app gives "app (Unable to get the app name from
                    // file description (...))".
                    sm_strApplicationName = sm_strApplicationName + " (Unable to get the app name from file description (" + exc1.Message + "))";
                }
            }

            //
            // Truncate - can't be longer han 128 characters
            if (!String.IsNullOrEmpty(sm_strApplicationName) && sm_strApplicationName.Length > 128)
            {
                // A 200-character name keeps only its first 128 characters; names of 128 or fewer
                // characters, and null or empty ones, pass unchanged.
                sm_strApplicationName = sm_strApplicationName.Substring(0, 128);
            }
        }
    }
}
