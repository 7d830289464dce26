/*
 * Hosts one SALicInterface object over a .NET Remoting HTTP channel, a WCF service host, or both,
 * as chosen in SALicSvrOptions. Init must run first and copies the options. Start brings up the
 * selected servers, and Stop tears them down and shuts the interface down. Running state is
 * inferred from whether the WCF host or the remoting channel is set, so Init and Start refuse to
 * run while either exists.
 */
using ACLicInf;
using Galtarix.SAL.Common;
using Galtarix.SAL.Inf;
using Galtarix.SAL.SALicImpLib;
using System;
using System.Reflection;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Http;
using System.Runtime.Remoting.Metadata;
using System.ServiceModel;
using System.ServiceModel.Description;

namespace Galtarix.SAL.Server
{
	public class SALicSvrOptions
	{
		public eSALicSvrType ServerType;

		public eSALLicSvrWcfType WcfServerType;

		public int MaxSessionsNonEnterprise = 2;

		public int WcfServerPort = 3581;

		public int LegacyServerPort = 2424;
	}
	[Serializable]
	[SoapType(XmlNamespace = "http://schemas.microsoft.com/clr/nsassem/Galtarix.RENLETEC.ACLicSrv/ACLicSrv%2C%20Version%3D6.0.0.0%2C%20Culture%3Dneutral%2C%20PublicKeyToken%3D2a06c44ecf114f0f")]
	public class SALicSvr
	{
		public const int DEFAULT_PORT = 2424;

		public const int WCF_DEFAULT_PORT = 3581;

		private bool m_bInitialized;

		private SALicInterface m_oLicInterface = new SALicInterface();

		private HttpChannel m_oChannel;

		private eSALLicSvrWcfType m_WcfServerType;

		private int m_nWcfServerPort;

		private ServiceHost m_WcfServiceHost;

		private int m_nLegacyServerPort;

		/// <summary>
		/// Set only when this instance created and registered the HTTP channel, so that Stop
		/// unregisters only a channel of its own.
		/// </summary>
		private bool m_bWeRegisteredChannel;

		private ObjRef m_objRef;

		/// <summary>
		/// Throws while running. Each call adds an AssemblyResolve handler, then tells the
		/// interface whether the server type is STANDALONE and passes it the non-enterprise session
		/// limit.
		/// </summary>
		public void Init(SALicSvrOptions opts)
		{
			if (this.IsRunning())
			{
				throw new InvalidOperationException(Galtarix.Licensing.StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒉᓖᓞᓜᓝᒉᒷᒸᒽᒉᓋᓎᒉᓠᓑᓒᓕᓎᒉᓝᓑᓎᒉᓜᓎᓛᓟᓒᓌᓎᒉᓒᓜᒉᓛᓞᓗᓗᓒᓗᓐᒗ"));
			}
			this.m_bInitialized = true;
			AppDomain.CurrentDomain.AssemblyResolve += SALicSvr.OnAssemblyResolve;
			this.m_WcfServerType = opts.WcfServerType;
			this.m_nWcfServerPort = opts.WcfServerPort;
			this.m_nLegacyServerPort = opts.LegacyServerPort;
			this.m_oLicInterface.Init(opts.ServerType == eSALicSvrType.STANDALONE, opts.MaxSessionsNonEnterprise);
		}

		/// <summary>
		/// Assembly loads whose name starts with a fixed decoded prefix get the assembly that
		/// defines ILicenseInfo. Any other name, or any exception, yields null, so the normal
		/// resolution failure goes on.
		/// </summary>
		private static Assembly OnAssemblyResolve(object sender, ResolveEventArgs args)
		{
			Assembly result;
			try
			{
				if (args.Name.StartsWith(Galtarix.Licensing.StringDecoder.Decode("ᒪᒬᒵᓒᓌᒲᓗᓏᒕᒉ")))
				{
					result = typeof(ILicenseInfo).Assembly;
				}
				else
				{
					result = null;
				}
			}
			catch (Exception)
			{
				result = null;
			}
			return result;
		}

		private bool IsRunning()
		{
			return this.m_WcfServiceHost != null || this.m_oChannel != null;
		}

		private void StartWcfServer()
		{
			Uri uri = new Uri(string.Format(Galtarix.Licensing.StringDecoder.Decode("ᓑᓝᓝᓙᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵ"), this.m_nWcfServerPort));
			// Hosts the existing m_oLicInterface object as a singleton instead of letting WCF
			// create service instances.
			this.m_WcfServiceHost = new ServiceHost(this.m_oLicInterface, new Uri[]
			{
				uri
			});
			ServiceHost host = this.m_WcfServiceHost;
			Type contractType = typeof(ISALicInterface);
			BasicHttpBinding binding = new BasicHttpBinding
			{
				MaxReceivedMessageSize = 2147483647L
			};
			host.AddServiceEndpoint(contractType, binding, Galtarix.Licensing.StringDecoder.Decode("ᒲᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
			// A second endpoint exposes ISALicMetaInterface over WebHttpBinding at an absolute
			// address built with the same port; WebHttpBehavior lets that binding dispatch
			// web-style calls.
			ServiceEndpoint serviceEndpoint = this.m_WcfServiceHost.AddServiceEndpoint(typeof(ISALicMetaInterface), new WebHttpBinding
			{
				MaxReceivedMessageSize = 2147483647L
			}, string.Format(Galtarix.Licensing.StringDecoder.Decode("ᓑᓝᓝᓙᒣᒘᒘᓕᓘᓌᓊᓕᓑᓘᓜᓝᒣᓤᒙᓦᒘᒼᒪᒵᒶᓎᓝᓊᓍᓊᓝᓊ"), this.m_nWcfServerPort));
			serviceEndpoint.Behaviors.Add(new WebHttpBehavior());
			ServiceMetadataBehavior item = new ServiceMetadataBehavior
			{
				HttpGetEnabled = true
			};
			this.m_WcfServiceHost.Description.Behaviors.Add(item);
			this.m_WcfServiceHost.Open();
		}

		private void StartLegacyServer()
		{
			// Turning custom errors off lets remote callers receive full exception details.
			if (RemotingConfiguration.CustomErrorsMode != CustomErrorsModes.Off)
			{
				RemotingConfiguration.CustomErrorsMode = CustomErrorsModes.Off;
			}
			// Reuses an HTTP channel already registered in the process under its decoded name, and
			// creates one on the legacy port only when none exists.
			this.m_oChannel = (HttpChannel)ChannelServices.GetChannel(Galtarix.Licensing.StringDecoder.Decode("ᓑᓝᓝᓙ"));
			if (this.m_oChannel == null)
			{
				this.m_oChannel = new HttpChannel(this.m_nLegacyServerPort);
				ChannelServices.RegisterChannel(this.m_oChannel, false);
				this.m_bWeRegisteredChannel = true;
			}
			// Publishes the interface object at a well-known URI and keeps the ObjRef so that Stop
			// can undo the publication.
			this.m_objRef = RemotingServices.Marshal(this.m_oLicInterface, Galtarix.Licensing.StringDecoder.Decode("ᒵᓒᓌᒲᓗᓝᓎᓛᓏᓊᓌᓎ"));
		}

		/// <summary>
		/// Starts the legacy server first and then WCF, catching each attempt on its own so that
		/// one failure does not block the other.
		/// </summary>
		private void StartServers()
		{
			if (!this.m_bInitialized)
			{
				throw new InvalidOperationException(Galtarix.Licensing.StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒉᓖᓞᓜᓝᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓋᓎᓏᓘᓛᓎᒉᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒬᓑᓊᓗᓗᓎᓕ"));
			}
			Exception ex = null;
			Exception ex2 = null;
			try
			{
				if (this.m_WcfServerType == eSALLicSvrWcfType.BOTH || this.m_WcfServerType == eSALLicSvrWcfType.LEGACYONLY)
				{
					this.StartLegacyServer();
				}
			}
			catch (Exception ex3)
			{
				SAEventLogger.WriteErrorToEventLog(ex3.Message);
				ex = ex3;
			}
			try
			{
				if (this.m_WcfServerType == eSALLicSvrWcfType.BOTH || this.m_WcfServerType == eSALLicSvrWcfType.WCFONLY)
				{
					this.StartWcfServer();
				}
			}
			catch (Exception ex4)
			{
				ex2 = ex4;
				string format = Galtarix.Licensing.StringDecoder.Decode("");
				// An access-denied error on the HTTP address gets an extra line built from two
				// decoded strings and the current Windows account name.
				if (ex4 is AddressAccessDeniedException)
				{
					System.Security.Principal.WindowsIdentity current = System.Security.Principal.WindowsIdentity.GetCurrent();
					string arg = (current != null) ? current.Name : string.Empty;
					format = Environment.NewLine + string.Format(Galtarix.Licensing.StringDecoder.Decode("ᒹᓕᓎᓊᓜᓎᒉᓊᓍᓍᒉᓞᓛᓕᓊᓌᓕᒉᒋᓤᒙᓦᒋᒉᓊᓗᓍᒉᒋᓤᒚᓦᒋᒉᓏᓘᓛᒉᓞᓜᓎᓛᒉᓤᒛᓦᒗ"), Galtarix.Licensing.StringDecoder.Decode("ᓞᓛᓕᒦᓑᓝᓝᓙᒣᒘᒘᒔᒣᒜᒞᒡᒚᒘᒼᒪᒵ"), Galtarix.Licensing.StringDecoder.Decode("ᓞᓛᓕᒦᓑᓝᓝᓙᒣᒘᒘᒔᒣᒜᒞᒡᒚᒘᒼᒪᒵᒶᓎᓝᓊᓍᓊᓝᓊ"), arg);
				}
				SAEventLogger.WriteErrorToEventLog(string.Format(Galtarix.Licensing.StringDecoder.Decode("ᓤᒙᓦᓤᒚᓦ"), ex4.Message, format));
			}
			// With BOTH, only a double failure throws, and it throws the WCF error. A lone legacy
			// failure goes to Console.Error, and a lone WCF failure is only logged. A
			// single-server type rethrows that server's own error.
			if (this.m_WcfServerType == eSALLicSvrWcfType.BOTH)
			{
				if (ex2 != null && ex != null)
				{
					throw ex2;
				}
				if (ex != null)
				{
					Console.Error.WriteLine(Galtarix.Licensing.StringDecoder.Decode("ᒲᓐᓗᓘᓛᓎᓍᒉᓎᓡᓌᓎᓙᓝᓒᓘᓗᒉᓜᓝᓊᓛᓝᓒᓗᓐᒉᓕᓎᓐᓊᓌᓢᒉᓜᓎᓛᓟᓒᓌᓎᒣᒉ") + ex.Message);
					return;
				}
			}
			else if (this.m_WcfServerType == eSALLicSvrWcfType.WCFONLY)
			{
				if (ex2 != null)
				{
					throw ex2;
				}
			}
			else if (this.m_WcfServerType == eSALLicSvrWcfType.LEGACYONLY && ex != null)
			{
				throw ex;
			}
		}

		public void Start()
		{
			if (!this.m_bInitialized)
			{
				throw new InvalidOperationException(Galtarix.Licensing.StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒲᓗᓒᓝᒉᓖᓞᓜᓝᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓋᓎᓏᓘᓛᓎᒉᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓊᓛᓝ"));
			}
			if (this.IsRunning())
			{
				throw new InvalidOperationException(Galtarix.Licensing.StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓊᓛᓝᒉᓖᓞᓜᓝᒉᒷᒸᒽᒉᓋᓎᒉᓠᓑᓒᓕᓎᒉᓝᓑᓎᒉᓜᓎᓛᓟᓒᓌᓎᒉᓒᓜᒉᓛᓞᓗᓗᓒᓗᓐᒗ"));
			}
			this.StartServers();
		}

		public void Stop()
		{
			if (!this.IsRunning())
			{
				throw new InvalidOperationException(Galtarix.Licensing.StringDecoder.Decode("ᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓊᓛᓝᒉᓖᓞᓜᓝᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓋᓎᓏᓘᓛᓎᒉᒼᒪᒵᓒᓌᒼᓟᓛᒗᒼᓝᓘᓙ"));
			}
			// Order: drop the remoting publication, close the WCF host if it is open, shut down
			// the interface, then unregister the channel only if this instance registered it.
			if (this.m_objRef != null)
			{
				RemotingServices.Unmarshal(this.m_objRef);
				this.m_objRef = null;
			}
			if (this.m_WcfServerType == eSALLicSvrWcfType.BOTH || this.m_WcfServerType == eSALLicSvrWcfType.LEGACYONLY)
			{
				RemotingServices.Disconnect(this.m_oLicInterface);
			}
			if (this.m_WcfServiceHost != null)
			{
				if (this.m_WcfServiceHost.State == CommunicationState.Opened)
				{
					this.m_WcfServiceHost.Close();
				}
				this.m_WcfServiceHost = null;
			}
			this.m_oLicInterface.Shutdown();
			if (this.m_oChannel != null && this.m_bWeRegisteredChannel)
			{
				ChannelServices.UnregisterChannel(this.m_oChannel);
				this.m_oChannel = null;
				this.m_bWeRegisteredChannel = false;
			}
		}
	}
}
