using System.IO;
using System.Windows.Forms;

namespace Galtarix.KHelpFinder
{
	/// <summary>
	/// The product's help finder (a COM class on Windows, a plain class here): finds the compiled
	/// help file of an application, named after it beside it (Program.exe gives Program.chm), and
	/// opens it at a topic, in the help viewer that MONO_HELP_VIEWER names (file::/topic). An
	/// application without a help file shows nothing.
	/// </summary>
	public interface IKChmHlp
	{
		void ShowHelp(string strApplication, int nTopicID);
		string ServicePack { get; }
	}

	/// <summary>The help finder's COM class interface.</summary>
	public interface KChmHlp : IKChmHlp
	{
	}

	public class KChmHlpClass : KChmHlp
	{
		/// <summary>The product's service pack level.</summary>
		public string ServicePack
		{
			get { return Galtarix.RENLETEC.Configuration.AscentInfo.ServicePack.ToString(); }
		}

		public void ShowHelp(string strApplication, int nTopicID)
		{
			if (string.IsNullOrEmpty(strApplication))
				return;
			string strHelpFile = Path.ChangeExtension(strApplication, ".chm");
			if (File.Exists(strHelpFile))
				Help.ShowHelp(null, strHelpFile, nTopicID.ToString());
		}
	}
}
