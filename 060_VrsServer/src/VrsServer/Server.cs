/*
 * Hosts the image-processing engine in its own process and serves one request at a time from a
 * remote queue reached over an IPC remoting channel. The constructor connects to the queue,
 * initializes the VrsCmd engine and fetches its global settings bag, then starts a worker thread
 * running ProcessRequests, while Run keeps the UI message loop on the calling thread. For each
 * request the worker writes the license level into the settings bag, runs either sheet processing
 * or classification, times the work and sends back a response. The loop ends when a receive or a
 * send keeps failing, after which TerminateServer shuts the process down.
 */
using System;
using System.Text;
using System.Diagnostics;
using System.Windows.Forms;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Threading;

using Galtarix.Eclipse.Toolkit;
using System.Runtime.InteropServices;
using System.IO;
using Galtarix.Eclipse.Toolkit.Workflows;
using Galtarix.Eclipse.Toolkit.Storage;

namespace VrsServer
{
	internal class Server
	{
        /// <summary>
        /// Number of attempts, one second apart, for each ReceiveRequest or SendResponse call
        /// before the client is treated as gone.
        /// </summary>
        private const int remoteCallRetryLimit = 10;
		private Process					m_parentProcess;
		public MainForm					m_MainForm;
		IVrsQueueRemote					m_vrsQueueRemote;
		VrsCmd							m_vrsCmd;
		VrsClassify						m_vrsClassify;
		private StreamWriter			m_log;
		private delegate void RequestHandler(VrsRequest request);
		private delegate void ResponseHandler(VrsResponse response);

		/// <summary>
		/// The log writer is shared with Program, which closes it at exit; the constructor must
		/// finish before Run, since it starts the worker thread that feeds the form.
		/// </summary>
		public Server(int parentPid, string vrsQueueURL, bool showMainForm, StreamWriter log, string callerId)
		{
			m_log = log;

			try
			{
				// GetProcessById throws ArgumentException when no process has that id; the field
				// then stays null and is not read again here.
				m_parentProcess = Process.GetProcessById(parentPid);
			}
			catch (ArgumentException)
			{ }	// OK: No parent process, must be console!

			if (showMainForm)
			{
				m_MainForm = new MainForm(this);
			}

			// Create a client channel.
			IpcChannel channel = new IpcChannel();
			// A parameterless IpcChannel acts as a client channel, which the proxy created below
			// uses to reach the queue URL.
			ChannelServices.RegisterChannel(channel, false);
			
			// Create a proxy for the requested remote object.
			m_vrsQueueRemote = (IVrsQueueRemote) Activator.GetObject(typeof(IVrsQueueRemote), vrsQueueURL);
			
			if (m_vrsQueueRemote == null)
			{
				MessageBox.Show(Resources.FailedToConnectWithClientException,
                    Resources.VrsServerErrorCaption);
				return;
			}

			m_vrsCmd = new VrsCmd();
            // An empty /id value falls back to the built-in id.
            string vrsId = callerId.Length > 0 ? callerId : Server.FrontOfficeEclipseToolkitVrsID;	// ID that appears in log file
			m_vrsCmd.Init(vrsId, Server.FrontOfficeEclipseToolkitVrsAuth);
			m_vrsCmd.OpenVrs();	// starts log file
			// This handle is what SetLicense writes into, so it has to be obtained before the
			// worker thread starts.
			m_hGlobalBag = m_vrsCmd.GetGlobalBag();

			m_vrsClassify = new VrsClassify();

			// Start thread to listen
			Thread thread = new Thread(new ThreadStart(this.ProcessRequests));
			// The worker runs ProcessRequests, which loops for the life of the process, separately
			// from the UI thread in Run.
			thread.Start();
		}

		public void TerminateVrsCmd()
		{
			m_vrsCmd.Term();
		}

		public void Run()
		{
			// With a form, closing it ends the loop; without one, only Application.Exit from
			// TerminateServer does.
			if (m_MainForm != null)
			{
				Application.Run(m_MainForm);
			}
			else
			{
				Application.Run();
			}
		}

		[DllImport("KSecMgr.dll")]
		static extern int SecurityManager_GetCurrentStateEx (
			int		eFeature, 
			ref int bImportPermitted,
			ref int dwState,
			ref int dwImportLicenseFound,
			ref int dwLicenseRequired, 
			ref IntPtr hGlobalBag,
			StringBuilder szScannerMake,
			StringBuilder szScannerModel
			);

		[DllImport("KAS.dll")]
		static extern int KAS_SetSettingDword(
			IntPtr	hGlobalBag,
			string	szSettingName,
			string	szAttributeName,
			int		value
			);
		// hGlobalBag handle to FrontOfficeEclipseToolkit VrsCmd DLL instance
		private IntPtr m_hGlobalBag = IntPtr.Zero;

		/// <summary>
		/// Runs on the worker thread: it blocks in ReceiveRequest for the next request, processes
		/// it, sends the response, and repeats until remoting fails.
		/// </summary>
		public void ProcessRequests()
		{
			Galtarix.Eclipse.Toolkit.Workflows.Timer timer = new Galtarix.Eclipse.Toolkit.Workflows.Timer();
			int serverPid = Process.GetCurrentProcess().Id;
			ImageStorage.Initialize();
			for(; ;)
			{
				VrsRequest request = null;
				int tryCount = 0;
				bool remotingException;
				// With a limit of 10, failures on attempts 1 to 9 each log and sleep one second; a
				// tenth failure logs the final message and breaks out with remotingException still
				// true.
				do
				{
					++tryCount;
					remotingException = false;
					try
					{
						request = m_vrsQueueRemote.ReceiveRequest(serverPid);
					}
					catch (RemotingException e)
					{
						remotingException = true;
						m_log.WriteLine(String.Format("{2} : {3} : Server.ProcessRequests failed to ReceiveRequest, pid={0}, exception message={1}",
							serverPid, e.Message, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
						if (tryCount < remoteCallRetryLimit)	// try this failed call some number of times
						{
							System.Threading.Thread.Sleep(1000);	// wait a second in between tries
						}
						else
						{
                            m_log.WriteLine(String.Format("{2} : {3} : Server.ProcessRequests failed to ReceiveRequest {0} times, server pid {1} exiting.",
								tryCount, serverPid, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
							break;
						}
					}
				} while (remotingException);

				if (remotingException)	// remoting failed
				{
					// Client must have died, so quit this process too
					break;
				}

				// Measures the time from receipt through processing, which is reported back to the
				// client in the response.
				timer.Start();
				if (m_MainForm != null)
				{
					m_MainForm.RequestReceived(request);
				}

				SetLicense(request);	// must happen before ProcessSheet call

				VrsResponse response = null;
				// Profile and document-class states both go through full sheet processing with the
				// front and back file names; the classify state uses only the front classifier
				// image.
				if (request.FrontInfo.AutoProfileState ==
					Galtarix.Eclipse.Toolkit.Pages.Page.AutoProfileState.StateProfile ||
					request.FrontInfo.AutoProfileState ==
					Galtarix.Eclipse.Toolkit.Pages.Page.AutoProfileState.StateDocClass)
				{
					string profileName = "";
					int confidence = 0;

					m_vrsCmd.ProcessSheet(
						request.VrsCmdString,
						request.ProfilePath,
						request.FrontInfo.InputImageFilename,
						request.BackInfo.InputImageFilename,
						request.FrontInfo.OutputImageFilename,
						request.BackInfo.OutputImageFilename,
						request.FrontInfo.HVRSScanResult,
						request.BackInfo.HVRSScanResult,
						out profileName,
						out confidence);
						
					response = new VrsResponse(profileName, confidence);

				}
				else if (request.FrontInfo.AutoProfileState==
					Galtarix.Eclipse.Toolkit.Pages.Page.AutoProfileState.StateClassify)
				{
					string profileName;
					int confidence = 0;
					try 
					{
						confidence = m_vrsClassify.classify(
							request.FrontInfo.ClassifierImageFilename,
							request.FrontInfo.ClassifierConfidenceThreshold,
							out profileName);

						response = new VrsResponse(profileName,confidence);
					} 
					catch (ToolkitException t)
					{
						string firstMessageArg = "<>";
						// Only the first message argument is logged, and "<>" stands in when there
						// are none.
						if (t.MessageArgs.GetLength(0) > 0)
						{
							firstMessageArg = t.MessageArgs[0].ToString();
						}
						m_log.WriteLine(String.Format("{3} : {4} : Classifier failed, pid={0}, exception message={1}, args={2}", 
							serverPid, t.Message, firstMessageArg, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
						// Rethrowing ends the worker thread, so the unhandled-exception handler in
						// Program shows and logs the error.
						throw t;
					}
				}
				else
				{
					// Any other state also ends the worker thread with an exception, so response
					// is never left null when the timing code below runs.
					throw new ToolkitException(this, "Resources.UnrecognizedAutoProfileStateException",
						request.FrontInfo.AutoProfileState.ToString());
				}
					
				timer.Stop();
				response.CPUTime = timer.TotalCPUTime;
				response.ElapsedTime = timer.ElapsedTime;
				response.SheetSerialNumber = request.SheetSerialNumber;
				// The timer is reset and restarted here so that the next span covers only the
				// SendResponse retries.
				timer.Reset();
				timer.Start();

				// The same retry rule as for ReceiveRequest applies to sending.
				tryCount = 0;
				do
				{
					tryCount++;
					remotingException = false;
					try
					{
						m_vrsQueueRemote.SendResponse(response, serverPid);
					}
					catch (RemotingException e)
					{
						remotingException = true;
						m_log.WriteLine(String.Format("{2} : {3} : Server.ProcessRequests failed to SendResponse, pid={0}, exception message={1}",
							serverPid, e.Message, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
						if (tryCount < remoteCallRetryLimit)	// try this failed call some number of times
						{
							System.Threading.Thread.Sleep(1000);	// wait a second in between tries
						}
						else
						{
							m_log.WriteLine(String.Format("{2} : {3} : Server.ProcessRequests failed to SendResponse {0} times, server pid {1} exiting.",
								tryCount, serverPid, DateTime.Now.ToShortDateString(), DateTime.Now.ToShortTimeString()));
							break;
						}
					}
				}
				while (remotingException);

				if (remotingException)	// remoting failed
				{
					// Client must have died, so quit this process too
					break;
				}

				timer.Stop();
				if (m_MainForm != null)
				{
					m_MainForm.ResponseSent(response);
				}	
			} // for(;;) for first request - loop forever waiting for SendResponse() to listen
			// Reached only after the retry limit was hit, which is taken to mean the client
			// process is gone.
			ImageStorage.Terminate();
			TerminateServer();
		}

		private void SetLicense(VrsRequest request)
		{
			EclipseLicenseLevel licenseLevel = GetLicenseLevel(request);
			// Every level at or below eclipseLicense1Page collapses to eclipseLicense1Page and
			// every higher level becomes eclipseLicenseProfessional, so the engine only ever
			// receives one of these two values.
			licenseLevel = (licenseLevel <= EclipseLicenseLevel.eclipseLicense1Page) ? 
				EclipseLicenseLevel.eclipseLicense1Page : EclipseLicenseLevel.eclipseLicenseProfessional;

			// A non-zero status from the settings bag aborts the request with an exception.
			int status = KAS_SetSettingDword(m_hGlobalBag, "VRS.Master.Image.L.Level",
				"Attribute.Value", (int)licenseLevel);
			if (status != 0)
			{
				throw new ToolkitException(this,
					Resources.LicenseLevelWriteFailedException,
					status.ToString());
			}
			status = KAS_SetSettingDword(m_hGlobalBag, "The.DSO.Flag",
				"Attribute.Value", (int)request._DSO);
		}

		private static EclipseLicenseLevel GetLicenseLevel(VrsRequest request)
		{
			// If either page's validator fails to match, the whole sheet drops to the one-page
			// level.
			if (! ValidateImageLicense(request.FrontInfo) ||
				! ValidateImageLicense(request.BackInfo))
			{
				return EclipseLicenseLevel.eclipseLicense1Page;
			}

			// The enum values are compared as integers and the lower one wins. A page with no
			// input image contributes eclipseLicenseUnlimited, so a one-sided sheet takes the
			// other page's level whenever that level's value is lower.
			return (EclipseLicenseLevel)Math.Min((int)LevelOf(request.FrontInfo), (int)LevelOf(request.BackInfo));
		}

		/// <summary>
		/// Recomputes the validator from the image's own size, resolution and sample layout plus
		/// the claimed level, and compares the result with the validator sent in the request. Any
		/// change to those values or to the claimed level gives a different string.
		/// </summary>
		private static bool ValidateImageLicense(VrsRequest.PageInfo info)
		{
			// Return true if no image is specified (to handle the tests
			// which don't specify an image.
			return info.InputImageFilename == null ||
				info.EclipseLicenseValidator == LicenseValidation.GetImageValidator(
                new Galtarix.Eclipse.Toolkit.Pages.ImageInfo(info.InputImageFilename),
				info.EclipseLicenseLevel);
		}

		private static EclipseLicenseLevel LevelOf(VrsRequest.PageInfo info)
		{
			// For tests which don't specify an image, return unlimited pages,
			// otherwise return the specified level.
			return (info.InputImageFilename == null) ? EclipseLicenseLevel.eclipseLicenseUnlimited : (EclipseLicenseLevel) info.EclipseLicenseLevel;
		}

		/// <summary>
		/// Called on the worker thread once the client is gone.
		/// </summary>
		private void TerminateServer()
		{
			if (m_MainForm != null)
			{
				// With a form, Application.Exit closes it; FormClosed then terminates the engine,
				// Run returns and Program closes the log.
				Application.Exit();	// close the main form if Show was specified on command line
				return;
			}
			else
			{	// we must close the log file because there is no form
				// Without a form nothing else would end the engine or close the shared log, so
				// both happen here.
				TerminateVrsCmd();
				if (m_log != null)
				{
					m_log.Close();
					m_log = null;
				}
			}

			// this throws an exception in release mode only,
			// saying that the EXE terminated with code 3
			try
			{
				// If Exit throws, the process is killed outright instead.
				Application.Exit();
			}
			catch (Exception)
			{
				Process p = Process.GetCurrentProcess();
				p.Kill();			// Try harder
				p.WaitForExit();
			}
		}
		private const string FrontOfficeEclipseToolkitVrsID = "Eclipse";
		private const string FrontOfficeEclipseToolkitVrsAuth = "AUTH_KEY_PLACEHOLDER";
	}
}
