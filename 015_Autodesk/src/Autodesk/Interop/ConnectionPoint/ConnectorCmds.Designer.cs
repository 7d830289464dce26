using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Resources;



namespace Autodesk.Interop.ConnectionPoint
{
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
	[DebuggerNonUserCode]
	internal class ConnectorCmds
	{
		private static ResourceManager resourceMan;

		private static CultureInfo resourceCulture;

		internal ConnectorCmds()
		{
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceMan, null))
				{
					ResourceManager resourceManager = new ResourceManager("Autodesk.Interop.ConnectionPoint.ConnectorCmds", typeof(ConnectorCmds).Assembly);
					resourceMan = resourceManager;
				}
				return resourceMan;
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}

		internal static string ACPTOOLTIPS
		{
			get
			{
				string result = ResourceManager.GetString("ACPTOOLTIPS", resourceCulture);
				return result;
			}
		}

		internal static string AUTODESKCONNECTIONPOINT
		{
			get
			{
				string result = ResourceManager.GetString("AUTODESKCONNECTIONPOINT", resourceCulture);
				return result;
			}
		}
	}
}
