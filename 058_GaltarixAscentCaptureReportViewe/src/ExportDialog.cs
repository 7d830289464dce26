using System;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;
using CrystalDecisions.Shared;

namespace Galtarix.AscentCapture.ReportViewer
{
    /// <summary>
    /// Wraps a save-file dialog whose filter lists Crystal Reports export formats, and maps the
    /// filter the user picks back to an ExportFormatType. The constructor registers the formats in
    /// a fixed order. That order defines both the filter entries and the integer keys used to
    /// translate the dialog's one-based FilterIndex.
    /// </summary>
    public class ExportDialog : IDisposable
	{
		private class ExportType
		{
			private string m_strDescription;
			private string m_strExtension;
			private ExportFormatType m_eType;

			public ExportType(string strDescription, string strExtension, ExportFormatType eType)
			{
				m_strDescription = strDescription;
				m_strExtension = strExtension;
				m_eType = eType;
			}

			public string Description
			{
				get	{ return m_strDescription; }
			}

			public string Extension
			{
				get	{ return m_strExtension; }
			}

			public ExportFormatType Type
			{
				get	{ return m_eType; }
			}
		}

		private SaveFileDialog m_oExportFileDialog = new SaveFileDialog();
		/// <summary>
		/// AddType assigns the keys 0, 1, 2 and so on in insertion order, taken from the current
		/// count. The values are ExportType entries.
		/// </summary>
		private ListDictionary m_oTypeList = new ListDictionary();

		public ExportDialog()
		{
			ReportViewerRes res = new ReportViewerRes();
			m_oExportFileDialog.Title = res.GetString("ExportDialogTitle");
			AddType("rpt", ExportFormatType.CrystalReport);
			AddType("pdf", ExportFormatType.PortableDocFormat);
			AddType("xls", ExportFormatType.Excel);
			// Excel and RTF each appear twice with the same extension. The two entries differ only
			// in their resource descriptions and format types.
			AddType("xls", ExportFormatType.ExcelRecord);
			AddType("doc", ExportFormatType.WordForWindows);
			AddType("rtf", ExportFormatType.EditableRTF);
			AddType("rtf", ExportFormatType.RichText);
			//
			// Add the file dialog filter.
			//
			// @8384 add .xls and .pdf filters
			System.Text.StringBuilder buf = new System.Text.StringBuilder();
			foreach (DictionaryEntry de in m_oTypeList)
			{
				ExportType type = de.Value as ExportType;
				// Each entry adds a description/pattern pair such as "Description (*.pdf)|*.pdf|".
				// The final trailing pipe is dropped below.
				buf.AppendFormat("{0} (*.{1})|*.{1}|", type.Description, type.Extension);
			}
			m_oExportFileDialog.Filter = buf.ToString(0, buf.Length-1);
		}

		public void Dispose()
		{
			if (null != m_oExportFileDialog)
			{
				m_oExportFileDialog.Dispose();
				m_oExportFileDialog = null;
			}
		}

		public DialogResult ShowForm(Form frmOwner)
		{
			return m_oExportFileDialog.ShowDialog(frmOwner);
		}

		public string FileName
		{
			get { return m_oExportFileDialog.FileName; }
			set { m_oExportFileDialog.FileName = value; }
		}

		public ExportFormatType Type
		{
			get
			{
				// FilterIndex is one-based while the keys start at 0, so choosing the second
				// filter gives key 1, the PDF entry.
				int index = m_oExportFileDialog.FilterIndex-1;
				ExportType type = m_oTypeList[index] as ExportType;
				return type.Type;
			}
			set
			{
				// The first entry with a matching type wins. If none matches, FilterIndex is left
				// unchanged.
				for (int i = 0; i < m_oTypeList.Count; i++)
				{
					ExportType type = m_oTypeList[i] as ExportType;
					if (type.Type == value)
					{
						m_oExportFileDialog.FilterIndex = i+1;
						break;
					}
				}
			}
		}

		private void AddType(string strExtension, ExportFormatType eType)
		{
			int iItem = m_oTypeList.Count;
			
			// The description text is looked up by a resource key built from the enum name, such
			// as "ExportFormatType.Excel".
			string resId = "ExportFormatType." + eType.ToString();
			ReportViewerRes res = new ReportViewerRes();
			m_oTypeList.Add(iItem, new ExportType(res.GetString(resId), strExtension, eType));
		}
	}
}
