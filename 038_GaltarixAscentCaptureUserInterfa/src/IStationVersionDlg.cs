namespace Galtarix.AscentCapture.UserInterface
{
	using System;
	using System.Runtime.InteropServices;
	using System.Windows.Forms;

	//
	// FUNCTION: IStationVersionDlg
	//
	//	PURPOSE: Declares the .NET interface that clients use to instantiate the StationVersionDlg object.
	//
	#region IStationVersionDlg Interface

	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsDual)]
	[Guid("18096ED8-6BBE-4754-876E-633006628215")]
	public interface IStationVersionDlg
	{
		//
		// FUNCTION: ShowStationVersions()
		//
		//	PURPOSE: Shows the form
		//
		Int32 ShowStationVersions ();
	}
	#endregion

}
