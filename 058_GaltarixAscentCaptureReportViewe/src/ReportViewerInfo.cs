using System;
using System.Windows.Forms;
using System.Drawing;

using Galtarix.RENLETEC.Configuration;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Per-user settings for the report viewer, kept under a sub key named by the application title
	/// and the current culture. Global settings use an empty report-file part, so they sit directly
	/// under the culture key.
	/// </summary>
	public class ReportViewerInfo
	{
		static string sm_strApplication = ReportViewerRes.ApplicationTitle;

		#region Properties

		public bool ShowTiming
		{
			get
			{
				return GetBool("ShowTiming", false);
			}
			set
			{
				SetBool("ShowTiming", value);
			}
		}

		public bool ShowSelectFormAtAppStart
		{
			get
			{
				return GetBool("ShowSelectFormAtAppStart", true);
			}
			set
			{
				SetBool("ShowSelectFormAtAppStart", value);
			}
		}

		public FormWindowState MainWindowState
		{
			get
			{
				// The stored int is cast straight to FormWindowState. A stored value outside the
				// enum range is not rejected here.
				return (FormWindowState)GetInt("WindowState", (int)FormWindowState.Maximized);
			}
			set
			{
				SetInt("WindowState", (int)value);
			}
		}

		public Point MainWindowLocation
		{
			get
			{
				return new Point(GetInt("WindowLeft", 10), GetInt("WindowTop", 10));
			}
			set
			{
				SetInt("WindowLeft", value.X);
				SetInt("WindowTop", value.Y);
			}
		}

		public Size MainWindowSize
		{
			get
			{
				return new Size(GetInt("WindowWidth", 620), GetInt("WindowHeight", 460));
			}
			set
			{
				SetInt("WindowWidth", value.Width);
				SetInt("WindowHeight", value.Height);
			}
		}

		public bool ShowGroup
		{
			get
			{
				return GetBool("ShowGroup", false);
			}
			set
			{
				SetBool("ShowGroup", value);
			}
		}

		public int Zoom
		{
			get
			{
				return GetInt("Zoom", 1);
			}
			set
			{
				SetInt("Zoom", value);
			}
		}

		#endregion

		#region Report Properties

		public string GetReportTitle(string strReportFile)
		{
			return GetString(strReportFile, "Title", string.Empty);
		}

		public void SetReportTitle(string strReportFile, string strReportTitle)
		{
			SetValue(strReportFile, "Title", strReportTitle);
		}

		public string GetReportDescription(string strReportFile)
		{
			return GetString(strReportFile, "Description", string.Empty);
		}

		public void SetReportDescription(string strReportFile, string strDescription)
		{
			SetValue(strReportFile, "Description", strDescription);
		}

		public string GetReportDateRangeTitle(string strReportFile)
		{
			return GetString(strReportFile, "DateRangeTitle", string.Empty);
		}

		public void SetReportDateRangeTitle(string strReportFile, string strDateRangeTitle)
		{
			SetValue(strReportFile, "DateRangeTitle", strDateRangeTitle);
		}

		public DateTime GetLastReportCacheUpdate(string strReportFile)
		{
			// The default "1/1/1980" and the stored text are both parsed with the current culture.
			// SetDate writes a yyyy-MM-dd form, which DateTime.Parse accepts under any culture.
			return DateTime.Parse(GetString(strReportFile, "LastUpdate", "1/1/1980"));
		}

		public void SetLastReportCacheUpdate(string strReportFile, DateTime dtmFileUpdate)
		{
			SetDate(strReportFile, "LastUpdate", dtmFileUpdate);
		}

		#endregion

		#region Configuration read/write

		private void SetBool(string strValueName, bool bValue)
		{
			// Booleans are stored as 1 or 0. GetBool treats any nonzero value as true.
			SetInt(strValueName, (bValue ? 1 : 0));
		}

		private void SetInt(string strValueName, int nValue)
		{
			// The empty report-file name puts these values at the application/culture level rather
			// than under a report.
			SetValue(string.Empty, strValueName, nValue);
		}

		private void SetDate(string strReportFile, string strValueName, DateTime dtmValue)
		{
			// Format the date/time with the yyyy-MM-dd HH:mm:ss.Fraction format.
			// SubKeyValue.set() will try to write the DATE value by using the built in formatting. 
			// This is ok for the US English locale, but makes the registry value change based on
			// the locale which we don't want.
			SetValue(strReportFile, strValueName, dtmValue.ToString(@"yyyy-MM-dd HH:mm:ss.ffffff"));
		}

		private void SetValue(string strReportFile, string strValueName, object oValue)
		{
			string strSubKeyPath = GetReportSubKeyPath(strReportFile);

			// Save the report profile information under the application's report sub key.
			AscentInfo.SetSubKeyValue(strSubKeyPath, strValueName, oValue, true);
		}

		private bool GetBool(string strValueName, bool bDefaultValue)
		{
			// Example: a stored value of 2 reads back as true, because only 0 means false.
			return (GetInt(strValueName, (bDefaultValue? 1 : 0)) != 0);
		}

		private int GetInt(string strValueName, int nDefaultValue)
		{
			// The value is parsed from its string form. A stored value that is not an integer
			// makes int.Parse throw, and nothing here catches that.
			return int.Parse(GetValue(string.Empty, strValueName, nDefaultValue).ToString());
		}

		private string GetString(string strReportFile, string strValueName, string strDefaultValue)
		{
			return GetValue(strReportFile, strValueName, strDefaultValue).ToString();
		}

		private object GetValue(string strReportFile, string strValueName, object oDefaultValue)
		{
			string strSubKeyPath = GetReportSubKeyPath(strReportFile);

			// Return the report profile information from the application's report sub key.
			// If the report profile or the value do not already exist then it will return the default value.
			return AscentInfo.GetSubKeyValue(strSubKeyPath, strValueName, oDefaultValue, true);
		}

		private string GetReportSubKeyPath(string strReportFile)
		{
			// Get the current locale info from AscentInfo which follows the user selection.
			string strCultureName = AscentInfo.GetCultureInfoName();
			// If no culture name is configured, "en" is used. Example: with an empty name and
			// report "Batch.rpt", the path is "<title>\en\Batch.rpt".
			strCultureName = (string.IsNullOrEmpty(strCultureName) ? "en" : strCultureName);
			
			// Settings are kept per culture, so a report's title and window settings saved under
			// one language are not seen under another.
			return string.Format(@"{0}\{1}\{2}", sm_strApplication, strCultureName, strReportFile);
		}

		#endregion
	}
}
