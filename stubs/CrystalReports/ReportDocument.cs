// Stand-in for the report engine's report document (CrystalDecisions.CrystalReports.Engine): a
// report file is plain text, one "Key=Value" line each (';' starts a comment): Title, Description,
// DateRangeTitle, Orientation (Portrait or Landscape), Group (the column the group tree lists) and
// Query (one SQL statement). The report's parameters are the query's @names. The rows come from a
// SQL Server database through System.Data.SqlClient and are shown in pages of a fixed number of rows.
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using CrystalDecisions.Shared;

namespace CrystalDecisions.CrystalReports.Engine
{
	/// <summary>A file that is not a report, or cannot be read.</summary>
	public class LoadSaveReportException : IOException
	{
		public LoadSaveReportException(string strMessage) : base(strMessage)
		{
		}
	}

	/// <summary>A parameter that the report does not have; the engine reports it as a COM error.</summary>
	public class ParameterFieldException : COMException
	{
		public ParameterFieldException(string strMessage) : base(strMessage, unchecked((int)0x80041019))
		{
		}
	}

	public class ReportDocument : IDisposable
	{
		private readonly Dictionary<string, string> m_oKeys = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
		private readonly Dictionary<string, object> m_oParameters = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
		private string m_strConnectionString;
		private string m_strLogonError = "No database logon was set for the report.";
		private List<string[]> m_oRows;

		public string FilePath { get; private set; }
		public string Title { get { return Key("Title"); } }
		public string Description { get { return Key("Description"); } }
		public string DateRangeTitle { get { return Key("DateRangeTitle"); } }
		public string GroupField { get { return Key("Group"); } }

		public PaperOrientation Orientation
		{
			get { return Key("Orientation").Equals("Landscape", StringComparison.OrdinalIgnoreCase) ? PaperOrientation.Landscape : PaperOrientation.Portrait; }
		}

		/// <summary>Rows on a page: fewer across a landscape page.</summary>
		public int RowsPerPage
		{
			get { return Orientation == PaperOrientation.Landscape ? 20 : 30; }
		}

		private string Key(string strKey)
		{
			string strValue;
			return m_oKeys.TryGetValue(strKey, out strValue) ? strValue : string.Empty;
		}

		public void Load(string strFilePath)
		{
			string[] astrLines;
			try
			{
				astrLines = File.ReadAllLines(strFilePath);
			}
			catch (Exception oException)
			{
				throw new LoadSaveReportException("Load report failed: " + oException.Message);
			}
			foreach (string strLine in astrLines.Select(s => s.Trim()).Where(s => s.Length > 0 && !s.StartsWith(";")))
			{
				int nEqual = strLine.IndexOf('=');
				if (nEqual <= 0)
				{
					throw new LoadSaveReportException("Load report failed: " + strFilePath + " is not a report.");
				}
				m_oKeys[strLine.Substring(0, nEqual).Trim()] = strLine.Substring(nEqual + 1).Trim();
			}
			if (Key("Query").Length == 0)
			{
				throw new LoadSaveReportException("Load report failed: " + strFilePath + " has no query.");
			}
			foreach (Match oMatch in Regex.Matches(Key("Query"), @"@(\w+)"))
			{
				m_oParameters[oMatch.Groups[1].Value] = null;
			}
			FilePath = strFilePath;
		}

		public void SetParameterValue(string strName, object oValue)
		{
			if (!m_oParameters.ContainsKey(strName))
			{
				throw new ParameterFieldException("Invalid parameter field name: " + strName);
			}
			m_oParameters[strName] = oValue;
			m_oRows = null;
		}

		public object GetParameterValue(string strName)
		{
			object oValue;
			return m_oParameters.TryGetValue(strName, out oValue) ? oValue : null;
		}

		/// <summary>
		/// The database the query runs on, as an ODBC connection string (Driver, Server, Database,
		/// Uid or Trusted_Connection); the stand-in reaches SQL Server drivers only.
		/// </summary>
		public void SetDatabaseLogon(string strOdbcConnectionString, string strPassword)
		{
			Dictionary<string, string> oParts = strOdbcConnectionString.Split(';').Where(s => s.Contains("="))
				.ToDictionary(s => s.Substring(0, s.IndexOf('=')).Trim(), s => s.Substring(s.IndexOf('=') + 1).Trim(), StringComparer.OrdinalIgnoreCase);
			string strDriver;
			m_oRows = null;
			m_strConnectionString = null;
			if (!oParts.TryGetValue("Driver", out strDriver) || strDriver.IndexOf("SQL", StringComparison.OrdinalIgnoreCase) < 0)
			{
				m_strLogonError = "The report engine's stand-in reaches SQL Server only, not " + strDriver + ".";
				return;
			}
			SqlConnectionStringBuilder oBuilder = new SqlConnectionStringBuilder { DataSource = oParts["Server"], InitialCatalog = oParts["Database"], Pooling = false };
			if (oParts.ContainsKey("Trusted_Connection"))
			{
				oBuilder.IntegratedSecurity = true;
			}
			else
			{
				oBuilder.UserID = oParts["Uid"];
				oBuilder.Password = strPassword ?? string.Empty;
			}
			m_strConnectionString = oBuilder.ConnectionString;
		}

		/// <summary>Drops the rows read, so that they are read again.</summary>
		public void Refresh()
		{
			m_oRows = null;
		}

		public string[] Columns { get; private set; }

		/// <summary>The rows of the query, read once from the database with the parameters' values.</summary>
		public List<string[]> Rows
		{
			get
			{
				if (m_oRows == null)
				{
					if (m_strConnectionString == null)
					{
						throw new InvalidOperationException(m_strLogonError);
					}
					using (SqlConnection oConnection = new SqlConnection(m_strConnectionString))
					using (SqlCommand oCommand = new SqlCommand(Key("Query"), oConnection))
					{
						foreach (KeyValuePair<string, object> oParameter in m_oParameters)
						{
							if (oParameter.Value == null)
							{
								throw new ParameterFieldException("Missing parameter values: " + oParameter.Key);
							}
							oCommand.Parameters.AddWithValue("@" + oParameter.Key, oParameter.Value);
						}
						oConnection.Open();
						using (DbDataReader oReader = oCommand.ExecuteReader())
						{
							Columns = Enumerable.Range(0, oReader.FieldCount).Select(oReader.GetName).ToArray();
							List<string[]> oRows = new List<string[]>();
							while (oReader.Read())
							{
								oRows.Add(Enumerable.Range(0, oReader.FieldCount).Select(i => Convert.ToString(oReader.GetValue(i))).ToArray());
							}
							m_oRows = oRows;
						}
					}
				}
				return m_oRows;
			}
		}

		/// <summary>The number of pages: one at least, the headings alone when there is no row.</summary>
		public int PageCount
		{
			get { return Math.Max(1, (Rows.Count + RowsPerPage - 1) / RowsPerPage); }
		}

		public IEnumerable<string[]> PageRows(int nPage)
		{
			return Rows.Skip((nPage - 1) * RowsPerPage).Take(RowsPerPage);
		}

		/// <summary>The line under the title: the date range that the parameters give.</summary>
		public string RangeLine
		{
			get
			{
				object oStart = GetParameterValue("ReportStart"), oEnd = GetParameterValue("ReportEnd");
				return oStart == null || oEnd == null ? string.Empty : string.Format("{0}: {1} - {2}", DateRangeTitle, oStart, oEnd);
			}
		}

		/// <summary>A page as text lines: title, range, headings, rows and the page number.</summary>
		public List<string> PageLines(int nPage)
		{
			List<string> oLines = new List<string> { Title, RangeLine, string.Empty, string.Join("\t", Columns ?? new string[0]) };
			oLines.AddRange(PageRows(nPage).Select(r => string.Join("\t", r)));
			oLines.Add(string.Empty);
			oLines.Add(string.Format("Page {0} of {1}", nPage, PageCount));
			return oLines;
		}

		public void ExportToDisk(ExportFormatType eFormat, string strFileName)
		{
			ReportExport.Write(this, eFormat, strFileName);
		}

		/// <summary>Prints the pages that the settings name (all when none is named) on their printer.</summary>
		public void PrintToPrinter(PrinterSettings oSettings)
		{
			int nFrom = oSettings.PrintRange == PrintRange.SomePages ? Math.Max(1, oSettings.FromPage) : 1;
			int nTo = oSettings.PrintRange == PrintRange.SomePages ? Math.Min(PageCount, oSettings.ToPage) : PageCount;
			int nPage = nFrom;
			using (PrintDocument oDocument = new PrintDocument { PrinterSettings = oSettings, DocumentName = Title })
			{
				oDocument.DefaultPageSettings.Landscape = Orientation == PaperOrientation.Landscape;
				oDocument.PrintPage += (oSender, oArgs) =>
				{
					// Drawn as an image of the page within the margins (Mono's printer places text and
					// lines at different scales).
					using (System.Drawing.Bitmap oPage = new System.Drawing.Bitmap(oArgs.MarginBounds.Width, oArgs.MarginBounds.Height))
					{
						using (System.Drawing.Graphics oGraphics = System.Drawing.Graphics.FromImage(oPage))
						{
							oGraphics.Clear(System.Drawing.Color.White);
							CrystalDecisions.Windows.Forms.PageRenderer.Draw(oGraphics, this, nPage, new System.Drawing.Rectangle(System.Drawing.Point.Empty, oPage.Size), -1);
						}
						oArgs.Graphics.DrawImage(oPage, oArgs.MarginBounds);
					}
					oArgs.HasMorePages = ++nPage <= nTo;
				};
				oDocument.Print();
			}
		}

		public void Close()
		{
			m_oRows = null;
		}

		public void Dispose()
		{
			Close();
		}
	}
}
