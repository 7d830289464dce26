using System.Text;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// Builds progress dialogs that differ only in caption and status text.
	/// </summary>
	public class ProgressMeterFactory
	{
		static public DxProgressMeter CreateLoadMeter()
		{
			DxProgressMeter progMeter = new DxProgressMeter();

			// Set these up ahead of time so we dont have to change the designer generated code
			progMeter.Caption = LocalResources.GetString("LoadingCaption");
			progMeter.Status = LocalResources.GetString("LoadingStatus");
			// Places the file name 3 pixels to the right of the status text, which depends on the
			// status text set just above.
			progMeter.DxFileNameText.Left = progMeter.DxStatusText.Right + 3;

			return progMeter;
		}

		static public DxProgressMeter CreateUpdateMeter()
		{
			DxProgressMeter progMeter = new DxProgressMeter();

			// Set these up ahead of time so we dont have to change the designer generated code
			progMeter.Caption = LocalResources.GetString("UpdatingCaption");
			progMeter.Status = LocalResources.GetString("UpdatingStatus");
			progMeter.DxFileNameText.Left = progMeter.DxStatusText.Right + 3;

			return progMeter;
		}

		static public DxProgressMeter CreateCheckMeter()
		{
			DxProgressMeter progMeter = new DxProgressMeter();

			// Set these up ahead of time so we dont have to change the designer generated code
			progMeter.Caption = LocalResources.GetString("CheckingCaption");
			progMeter.Status = LocalResources.GetString("CheckingStatus");
			progMeter.DxFileNameText.Left = progMeter.DxStatusText.Right + 3;

			return progMeter;
		}
	}
}
