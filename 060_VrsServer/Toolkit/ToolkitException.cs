using System;

namespace Galtarix.Eclipse.Toolkit
{
	/// <summary>
	/// An error of the toolkit: the message is formatted with its arguments, which stay in MessageArgs.
	/// </summary>
	[Serializable]
	public class ToolkitException : Exception
	{
		public ToolkitException(object source, string message, params object[] messageArgs)
			: base(string.Format(message, messageArgs))
		{
			Source = source == null ? null : source.GetType().FullName;
			MessageArgs = messageArgs;
		}

		public object[] MessageArgs { get; private set; }
	}
}
