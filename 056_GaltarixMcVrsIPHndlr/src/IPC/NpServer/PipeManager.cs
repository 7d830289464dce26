using System.Threading;
using System.Collections;
using System.Diagnostics;
using Galtarix.McVrsIPHndlr.IPC;
using Galtarix.McVrsIPHndlr.IPC.NamedPipes;
using System.Collections.Generic;
using Galtarix.McVrsIPHndlr.Exceptions;
using System;

namespace Galtarix.McVrsIPHndlr.IPC.NpServer
{
    public sealed class PipeManager : IChannelManager
    {
        private const int MAX_READ_BYTES = 5000;
        /// <summary>
        /// With the &lt;= check in Start, this allows NumberPipes + 1 pipe instances at once.
        /// </summary>
        uint NumberPipes = 5;
        uint OutBuffer = 512;
        uint InBuffer = 512;
        private bool _listen = true;
        private const int PIPE_MAX_STUFFED_TIME = 5000;  // The max time a pipe can be idle waiting for a response
        /// <summary>
        /// A synchronized wrapper over _pipes, created in Initialize and keyed by native pipe
        /// handle as an int.
        /// </summary>
        public Hashtable Pipes;
        private Hashtable _pipes = new Hashtable();
        private int numChannels;
        private string PipeName = "MCVRSSERVER";
        private Thread MainThread;
        private Thread ParentProcAliveThread;
        /// <summary>
        /// Must be set before Initialize: Start builds the pipe name from it and ParentProcMon
        /// parses it as a process id.
        /// </summary>
        private static string _clientProcessID;
        public object SyncRoot = new object();

        /// <summary>
        /// Keyed by the wrapper's hash code, which is handed to the client as the URI host; that
        /// number is the only handle to a session.
        /// </summary>
        private Dictionary<int, McVrsIPHndlr> m_mcVrsServers = new Dictionary<int, McVrsIPHndlr>();

        private ManualResetEvent Mre;   // Used to notify main listener thread to start a new instance of pipe

        public bool Listen
        {
            get
            {
                return _listen;
            }
            set
            {
                _listen = value;
            }
        }
        public static string ClientProcessID
        {
            get
            {
                return _clientProcessID;
            }
            set
            {
                _clientProcessID = value;
            }
        }

        /***********************************************************************
        * GetServerCount                                                      *
        *                                                                      *
        * PURPOSE: Returns the number of IPC Server Objects on the stack       *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: number of IPC Server Objects                                *
        *                                                                      *
        ***********************************************************************/
        public int GetServerCount()
        {
            return m_mcVrsServers.Count;
        }

        /***********************************************************************
        * Initialize                                                           *
        *                                                                      *
        * PURPOSE: Starts the pipe listener and parent process monitor threads *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        public void Initialize()
        {
            // Pipes and Mre must exist before the listener thread starts, because Start reads both
            // at once.
            Pipes = Hashtable.Synchronized(_pipes);
            Mre = new ManualResetEvent(false);

            MainThread = new Thread(new ThreadStart(this.Start));
            // Background threads do not keep the process alive on their own.
            MainThread.IsBackground = true;
            MainThread.Name = "Main Pipe Thread";
            MainThread.Start();

            ParentProcAliveThread = new Thread(new ThreadStart(this.ParentProcMon));
            ParentProcAliveThread.IsBackground = true;
            ParentProcAliveThread.Name = "Parent Proc Monitor Thread"; 
            ParentProcAliveThread.Start();

            // Gives the listener a second to create its first pipe before Initialize returns;
            // nothing waits for it explicitly.
            Thread.Sleep(1000);
        }

        /***********************************************************************
        * ParseQuery                                                           *
        *                                                                      *
        * PURPOSE: Parses query string into a dictionary                       *
        *                                                                      *
        * INPUTS:  query string                                                *
        *                                                                      *
        * OUTPUTS: dictionary of query string parameters                       *
        *                                                                      *
        ***********************************************************************/
        Dictionary<string, string> ParseQuery(string query)
        {
            Dictionary<string, String> dict = new Dictionary<string, string>();
            if (query.Length > 0)
            {
                // Uri.Query keeps the leading '?', which is stripped here; an empty query gives an
                // empty dictionary.
                string sQuery = query.Substring(1);   // remove ?
                string[] sArgs = sQuery.Split(new char[] { '&' });
                foreach(string arg in sArgs)
                {
                    string sep = "=";
                    // The split stops at the first '=', so a value may itself contain '='. Values
                    // are not unescaped here; callers unescape only the fields that need it.
                    string[] variables = arg.Split(sep.ToCharArray(), 2);
                    // Every pair must contain '=', or indexing [1] throws; a repeated key makes
                    // Add throw. A trailing '&' gives an empty pair and also throws. Example:
                    // "?duplex=true&dso=0" gives duplex="true", dso="0".
                    dict.Add(variables[0], variables[1]);
                }
            }
            return dict;
        }

        /***********************************************************************
        * HandleRequest                                                        *
        *                                                                      *
        * PURPOSE: Dispatches request                                          *
        *                                                                      *
        * INPUTS:  request - request string in the form of scheme://host/path  *
        *          e.g. mcvrs://0/open?multicoremode=true                      *
        *                                                                      *
        * OUTPUTS: response - zero or more lines in the form of key=value      *
        *          separated by \n                                             *
        *          Always returns at least ERRORCODE                           *
        *          e.g. ERRORCODE=0\nURI=mcvrs://hash/                         *
        *          All parameters that can be null should contain a space to   *
        *          ensure that valid clients can determine their presence.     *
        *          May also return other parameters depending on the request.  *
        ***********************************************************************/
        public string HandleRequest(string request)
        {
            try
            {
                // This default is returned only by paths that do not return early: /close and
                // /sheetComplete.
                string response = "ERRORCODE=0\n";
                Uri u = new Uri(request);
                if (u.Scheme != "mcvrs")
                    throw new Kerr(Kerr.Codes.KER_BADPARAM);

                // Host 0 is reserved for opening a session; any other host must be the hash code
                // an earlier open returned. A host that is not an integer throws and yields
                // ERRORCODE=-1.
                if (int.Parse(u.Host) == 0)
                {
                    if (u.AbsolutePath != "/open")
                        throw new Kerr(Kerr.Codes.KER_NOTIMPLEMENTED);

                    McVrsIPHndlr wrapper = new McVrsIPHndlr();

                    Dictionary<string, string> dict = ParseQuery(u.Query);
                    int ERR = wrapper.Open(int.Parse(dict["multicoremode"]));

                    int hashCode = 0;
                    if (ERR == 0)
                    {
                        hashCode = wrapper.GetHashCode();
                        m_mcVrsServers.Add(hashCode, wrapper);
                    }

                    return string.Format("ERRORCODE={0}\nURI=mcvrs://{1}/", ERR, hashCode);
                }
                else
                {
                    int hashCode = int.Parse(u.Host);
                    // The session is looked up before the path is checked, so every path, even an
                    // unknown one, fails with ERRORCODE=-1 for an unknown hash code.
                    McVrsIPHndlr wrapper = m_mcVrsServers[hashCode];

                    // The query is parsed for every path, so a malformed query fails even /close
                    // and /sheetComplete.
                    Dictionary<string, string> dict = ParseQuery(u.Query);
                    if (u.AbsolutePath == "/open")
                    {
                        throw new Kerr(Kerr.Codes.KER_NOTIMPLEMENTED);
                    }
                    else if (u.AbsolutePath == "/close")
                    {
                        // The session leaves the table before Close runs, so it is gone even if
                        // Close throws.
                        m_mcVrsServers.Remove(hashCode);
                        wrapper.Close();
                    }
                    else if (u.AbsolutePath == "/processImage")
                    {
                        // Only vrsCmdstring and tempFile are unescaped; the other values are
                        // parsed raw. bool.Parse accepts "true" or "false" in any case.
                        int ERR = wrapper.ProcessImage(bool.Parse(dict["duplex"]), Uri.UnescapeDataString(dict["vrsCmdstring"]), Uri.UnescapeDataString(dict["tempFile"]), bool.Parse(dict["front"]), int.Parse(dict["dso"]), bool.Parse(dict["dualsides"]));
                        return string.Format("ERRORCODE={0}", ERR);
                    }
                    else if (u.AbsolutePath == "/processError")
                    {
                        int ERR = wrapper.ProcessError(int.Parse(dict["lastError"]));
                        return string.Format("ERRORCODE={0}", ERR);
                    }
                    else if (u.AbsolutePath == "/sheetComplete")
                    {
                        wrapper.ReleaseMutex();
                    }
                    else if (u.AbsolutePath == "/deleteall")
                    {
                        int ERR = wrapper.DeleteAll(int.Parse(dict["timeout"]));
                        return string.Format("ERRORCODE={0}", ERR);
                    }
                    else if (u.AbsolutePath == "/resubmitall")
                    {
                        int ERR = wrapper.ResubmitAll(int.Parse(dict["timeout"]));
                        return string.Format("ERRORCODE={0}", ERR);
                    }
                    else if (u.AbsolutePath == "/getImageAndResults")
                    {
                        string frontFile, backFile, masterFrontFile, masterBackFile, classifierFrontFile, classifierBackFile;
                        string frontResults, backResults, classifierFrontScore, classifierBackScore, classifierFrontClass, classifierBackClass;
                        int ERR, RESULTCODE;

                        ERR = wrapper.GetImageAndResults(bool.Parse(dict["duplex"]),
                                                             out frontFile,
                                                             out backFile,
                                                             out masterFrontFile,
                                                             out masterBackFile,
                                                             out classifierFrontFile,
                                                             out classifierBackFile,
                                                             out frontResults,
                                                             out backResults,
                                                             out classifierFrontScore,
                                                             out classifierBackScore,
                                                             out classifierFrontClass,
                                                             out classifierBackClass,
                                                             out RESULTCODE);
                        // The full result set is returned only when both ERR and RESULTCODE are 0.
                        if (ERR == 0 && RESULTCODE == 0)
                        {
                            if (masterBackFile == null) masterBackFile = " ";
                            if (frontFile == null) frontFile = " ";
                            if (classifierFrontFile == null) classifierFrontFile = " ";
                            if (backFile == null) backFile = " ";
                            if (classifierBackFile == null) classifierBackFile = " ";
                            if (masterFrontFile == null) masterFrontFile = " ";
                            if (classifierFrontClass == null) classifierFrontClass = " ";
                            if (frontResults == null) frontResults = " ";
                            if (classifierBackClass == null) classifierBackClass = " ";
                            if (backResults == null) backResults = " ";
                            if (classifierBackScore == null) classifierBackScore = " ";
                            if (classifierFrontScore == null) classifierFrontScore = " ";
                            // Values are bound to keys by placeholder index, so reordering the
                            // argument list changes which value appears under which key.
                            return string.Format("ERRORCODE={0}\nMASTERFRONTFILENAME={1}\nMASTERBACKFILENAME={2}\nFRONTFILENAME={3}\nBACKFILENAME={4}\nFRONTRESULTS={5}\nBACKRESULTS={6}\nRESULTCODE={7}\nCLASSIFIERFRONTFILENAME={8}\nCLASSIFIERBACKFILENAME={9}\nCLASSIFIERFRONTSCORE={10}\nCLASSIFIERBACKSCORE={11}\nCLASSIFIERFRONTCLASS={12}\nCLASSIFIERBACKCLASS={13}",
                            ERR, masterFrontFile, masterBackFile, frontFile, backFile, frontResults, backResults, RESULTCODE, classifierFrontFile, classifierBackFile, classifierFrontScore, classifierBackScore, classifierFrontClass, classifierBackClass);
                        }
                        else
                        {
                            // The failure form always carries blank file and result fields and no
                            // classifier keys.
                            return string.Format("ERRORCODE={0}\nFRONTFILENAME= \nBACKFILENAME= \nFRONTRESULTS= \nBACKRESULTS= \nRESULTCODE={1}", ERR, RESULTCODE);
                        }
                    }
                    else
                        throw new Kerr(Kerr.Codes.KER_NOTIMPLEMENTED);
                }
                return response;
            }
            catch (Exception ex)
            {
                // Any exception, including parse errors and unknown sessions, becomes ERRORCODE=-1
                // with its message inserted as is.
                return string.Format("ERRORCODE=-1\nERRORMSG={0}\n", ex.Message);
            }
        }

        /***********************************************************************
        * Start                                                                *
        *                                                                      *
        * PURPOSE: Initializes the server and comm pipes                       *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        void Start()
        {
            try
            {
                while (Listen)
                {
                    //Check connection channels for closed channels due to flakiness
                    int[] temp = new int[Pipes.Keys.Count];

                    Pipes.Keys.CopyTo(temp, 0);

                    // the purpose of this for loop is to look for pipe connections that are in limbo.
                    // It happens sometime that one side of the connection times out before the other side
                    // The point of this check is to flush connections that are stuffed and preventing other connections
                    // from processing.
                    foreach (int i in temp)
                    {
                        ServerNamedPipe pipe = (ServerNamedPipe)Pipes[i];
                        if (pipe != null)
                        {
                            TimeSpan tme = DateTime.Now.Subtract(pipe.LastAction);
                            // Only connected pipes idle for more than PIPE_MAX_STUFFED_TIME are
                            // reaped; a pipe still waiting for a client is never reaped however
                            // long it sits.
                            if (tme.TotalMilliseconds > PIPE_MAX_STUFFED_TIME && pipe.PipeConnection.GetState() != InterProcessConnectionState.WaitingForClient)
                            {
                                pipe.Listen = false;
                                // The pipe's thread is aborted, then the channel is removed, which
                                // lowers the count and wakes this loop so a replacement can be
                                // created.
                                pipe.PipeThread.Abort();
                                RemoveServerChannel(pipe.PipeConnection.NativeHandle);
                            }
                        }
                    }

                    //See if we have more free channels and possibly add one
                    if (numChannels <= (int)NumberPipes)
                    {
                        // The pipe name includes the client process id, so each client process
                        // gets its own pipe name.
                        string PipeString = PipeName + ClientProcessID;
                        ServerNamedPipe AnonPipe = new ServerNamedPipe(PipeString, OutBuffer, InBuffer, MAX_READ_BYTES, false);
                        try
                        {
                            AnonPipe.Connect();
                            AnonPipe.LastAction = DateTime.Now;
                            // The count rises before the pipe is started and registered.
                            Interlocked.Increment(ref numChannels);
                            AnonPipe.Start();
                            Pipes.Add(AnonPipe.PipeConnection.NativeHandle, AnonPipe);
                        }
                        catch (InterProcessIOException)      // I think this happens when we are closing down
                        {
                            RemoveServerChannel(AnonPipe.PipeConnection.NativeHandle);
                            AnonPipe.Dispose();
                        }
                    }
                    else
                    {
                        //wait for changes in the connection channels or state
                        Mre.Reset();
                        // The event is reset before each wait, so only a Set during the wait wakes
                        // the loop early; the 1000 ms timeout keeps idle pipes checked even
                        // without a signal.
                        Mre.WaitOne(1000, false);
                    }
                }
            }
            catch
            {
            }
        }

        /***********************************************************************
        * Stop                                                                 *
        *                                                                      *
        * PURPOSE: Called when process is shutting down                        *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        public void Stop()
        {
            // Clearing the flag ends the listener loop; the Set wakes it if it is waiting.
            _listen = false;

            Mre.Set();

            try
            {
                int[] temp = new int[Pipes.Keys.Count];

                Pipes.Keys.CopyTo(temp, 0);

                //fake a close in each connection
                foreach (int i in temp)
                {
                    ((ServerNamedPipe)Pipes[i]).Listen = false;
                }

                // Destructively shut down clients
                // The client pipes could be stuffed on the client side and can't be written to
                // so clean them up by connecting to them, but not disposing, thus causing the server to exit
                // and exiting it ungracefully.
                // We do this by connecting and not disposing the pipe, which gets the connected clients
                // to exit.

                //try multiple times as channels may be shutting down.
                int x = numChannels * 3;
                for (int i = 0; i < x; i++)
                {
                    StopServerPipe();
                }

                Pipes.Clear();
                // Mre is nulled so a later WakeUp does nothing instead of touching a closed event.
                Mre.Close();
                Mre = null;
            }
            catch
            {
            }
        }

        /***********************************************************************
        * WakeUp                                                               *
        *                                                                      *
        * PURPOSE: Wakes up main server listening thread                       *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        public void WakeUp()
        {
            // Mre is null before Initialize and after Stop.
            if (Mre != null)
                Mre.Set();
        }

        /***********************************************************************
        * StopServerPipe                                                       *
        *                                                                      *
        * PURPOSE: The client pipes could be stuffed on the client side and    *
        *          can't be written to so clean them up by connecting to them, *
        *          but not disposing, thus causing the server to exit and      *
        *          exiting it ungracefully.                                    *
        *          We do this by connecting and not disposing the pipe, which  *
        *          gets the connected clients to exit.                         *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        private void StopServerPipe()
        {
            try
            {
                //Now just connect and don't do anything to force an abandoned connect exception on the client that is waiting
                ClientPipeConnection pipe = new ClientPipeConnection(PipeName + ClientProcessID);
                // The connection is closed only if it succeeded; any failure is ignored.
                if (pipe.TryConnect())
                {
                    pipe.Close();
                }
            }
            catch { }               //do nothing
        }

        /***********************************************************************
        * RemoveServerChannel                                                  *
        *                                                                      *
        * PURPOSE: Removes a server channel                                    *
        *                                                                      *
        * INPUTS:  channel                                                     *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        public void RemoveServerChannel(object param)
        {
            // The argument must be a boxed int, or the cast throws.
            int channel = (int)param;
            Interlocked.Decrement(ref numChannels);
            Pipes.Remove(channel);
            // Waking the listener lets it replace the removed channel without waiting out its
            // one-second timeout.
            WakeUp();
        }

        /***********************************************************************
        * ParentProcMon                                                        *
        *                                                                      *
        * PURPOSE: Monitor parent ID and shuts down IPC server if parent       *
        *          terminates                                                  *
        *                                                                      *
        * INPUTS:  None                                                        *
        *                                                                      *
        * OUTPUTS: None                                                        *
        *                                                                      *
        ***********************************************************************/
        private void ParentProcMon()
        {
            Process ParentProc;
            try
            {
                // GetProcessById throws if no such process is running; the monitor then ends
                // quietly and this process keeps running.
                ParentProc = System.Diagnostics.Process.GetProcessById(Convert.ToInt32(ClientProcessID));
                ParentProc.WaitForExit();
                // The process is killed outright once the client exits; Stop is not called first.
                Process.GetCurrentProcess().Kill();
            }
            catch
            {
            }
        }
    }
}
