using System;
using System.Diagnostics;

namespace Galtarix.Eclipse.Toolkit.Workflows
{
	/// <summary>
	/// Adds up the elapsed time and the process's CPU time of the spans between Start and Stop, in seconds.
	/// </summary>
	public class Timer
	{
		private readonly Stopwatch m_elapsed = new Stopwatch();
		private TimeSpan m_cpuAtStart;
		private TimeSpan m_cpuTotal;

		public void Start()
		{
			if (m_elapsed.IsRunning)
				return;
			m_cpuAtStart = Process.GetCurrentProcess().TotalProcessorTime;
			m_elapsed.Start();
		}

		public void Stop()
		{
			if (!m_elapsed.IsRunning)
				return;
			m_elapsed.Stop();
			m_cpuTotal += Process.GetCurrentProcess().TotalProcessorTime - m_cpuAtStart;
		}

		public void Reset()
		{
			m_elapsed.Reset();
			m_cpuTotal = TimeSpan.Zero;
		}

		public float ElapsedTime
		{
			get { return (float)m_elapsed.Elapsed.TotalSeconds; }
		}

		public float TotalCPUTime
		{
			get { return (float)m_cpuTotal.TotalSeconds; }
		}
	}
}
