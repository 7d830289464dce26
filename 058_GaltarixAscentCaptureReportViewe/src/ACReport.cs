using System;
using System.Drawing.Printing;
using System.IO;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using Galtarix.ObroVia;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// A statistics report: the report engine's document of a report file, logged on to the
	/// statistics database. A report that asks for a date range has the parameters ReportStart and
	/// ReportEnd.
	/// </summary>
	public class ACReport : IDisposable
	{
		private const string cm_strStartParameter = "ReportStart";
		private const string cm_strEndParameter = "ReportEnd";
		private readonly string m_strReportFilePath;
		// Kept as object (as the main window keeps its viewer), so that this class loads without the
		// report engine; its absence shows when a report is opened.
		private object m_oDocument;
		private DateTime m_dtmStart;
		private DateTime m_dtmEnd;

		public ACReport(string strReportFilePath)
		{
			m_strReportFilePath = strReportFilePath;
			m_oDocument = new ReportDocument();
			CrystalDocument.Load(strReportFilePath);
			ReconnectDatabase();
		}

		public string ReportFilePath
		{
			get { return m_strReportFilePath; }
		}

		/// <summary>The report's title; its file name when it has none.</summary>
		public string ReportTitle
		{
			get { return CrystalDocument.Title.Length > 0 ? CrystalDocument.Title : Path.GetFileNameWithoutExtension(m_strReportFilePath); }
		}

		public string Description
		{
			get { return CrystalDocument.Description; }
		}

		/// <summary>The title of the date range that the report asks for; empty when it asks for none.</summary>
		public string DateRangeTitle
		{
			get { return CrystalDocument.DateRangeTitle; }
		}

		public DateTime Start
		{
			get { return m_dtmStart; }
			set
			{
				CrystalDocument.SetParameterValue(cm_strStartParameter, value);
				m_dtmStart = value;
			}
		}

		public DateTime End
		{
			get { return m_dtmEnd; }
			set
			{
				CrystalDocument.SetParameterValue(cm_strEndParameter, value);
				m_dtmEnd = value;
			}
		}

		public bool Landscape
		{
			get { return CrystalDocument.Orientation == PaperOrientation.Landscape; }
		}

		/// <summary>The number of pages; the rows are read from the database when they are not yet read.</summary>
		public int LastPage
		{
			get { return CrystalDocument.PageCount; }
		}

		public ReportDocument CrystalDocument
		{
			get { return (ReportDocument)m_oDocument; }
		}

		/// <summary>The rows are read again when they are next shown.</summary>
		public void Refresh()
		{
			CrystalDocument.Refresh();
		}

		/// <summary>Logs the report on to the statistics database as the configuration names it.</summary>
		public void ReconnectDatabase()
		{
			ConnectionParameters oParameters = ConnectionParameters.Create(new DorvolinConfig(), false);
			CrystalDocument.SetDatabaseLogon(oParameters.ConnectionString, oParameters.Password);
		}

		public void Print(PrinterSettings oSettings)
		{
			CrystalDocument.PrintToPrinter(oSettings);
		}

		public void ExportToDisk(ExportFormatType eType, string strFileName)
		{
			CrystalDocument.ExportToDisk(eType, strFileName);
		}

		public void Dispose()
		{
			if (m_oDocument != null)
			{
				CrystalDocument.Dispose();
				m_oDocument = null;
			}
		}
	}
}
