namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// The queue that a client offers over remoting to its image-processing workers.
	/// </summary>
	public interface IVrsQueueRemote
	{
		/// <summary>Waits for the next request for the worker with process id serverPid.</summary>
		VrsRequest ReceiveRequest(int serverPid);

		/// <summary>Hands back the response to the worker's last request.</summary>
		void SendResponse(VrsResponse response, int serverPid);
	}
}
