/*
 * Shows a recovery report for a host drawing and its xrefs. ReportDialogLoad writes an in-memory
 * XML document with one Drawing element per file, turns it into HTML through an XSLT stylesheet
 * held in resources, and puts the result in the web browser control. Four GIF icons are embedded
 * in that HTML as base64 data URIs. Clicks in the page that navigate to a fixed toggle URL are
 * caught and used to show or hide sections. RecoverInformation must be set before the form loads,
 * because the Load handler reads engine_ without a null check.
 */
using System;
using System.IO;
using System.Xml.Xsl;
using System.Xml;
using System.Text;
using System.Windows.Forms;
using System.ComponentModel;
using Autodesk.AutoCAD.Internal.Forms;
namespace Autodesk.AutoCAD.RecoverAll
{
	public class ReportLogDialog : System.Windows.Forms.Form
	{
		/// <summary>
		/// The detail element most recently shown or hidden by reportWebBrowser_Navigating.
		/// </summary>
		private HtmlElement currentElement_;
		/// <summary>
		/// Cache of the four icon data URIs, filled on first use; the properties below give each
		/// icon a fixed index from 0 to 3.
		/// </summary>
		private string[] base64Images_ = new string[4];
		private RecoverEngine engine_;
		private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider_;

		public ReportLogDialog()
		{
			InitializeComponent();
			this.reportWebBrowser.ContextMenuStrip = null;
			this.helpProvider_ = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
			this.helpProvider_.HelpTopic = "RECOVERALL";
		}

		/// <summary>
		/// Supplies the host path and error and the xref path-to-error table that ReportDialogLoad
		/// reads.
		/// </summary>
		internal RecoverEngine RecoverInformation
		{
			set { this.engine_ = value; }
		}

		/// <summary>
		/// The cache is keyed by index only, so each index must always be used with the same file
		/// name. Read may return fewer bytes than asked for, so the loop keeps going until the
		/// buffer is full and throws EndOfStreamException if the stream ends early.
		/// </summary>
		private string GetResourceImageInBase64( string name, int index ) {
			if ( base64Images_[index] == null ) {
				using ( Stream s = System.Windows.Application.GetResourceStream( new Uri( "pack://application:,,,/AcRecoverAll;component/images/" + name ) ).Stream ) {
					var buf = new byte[s.Length];
					for ( int read = 0; read < buf.Length; ) {
						int n = s.Read( buf, read, buf.Length - read );
						if ( n <= 0 ) throw new EndOfStreamException();
						read += n;
					}
					base64Images_[index] = "data:image/gif;base64," + Convert.ToBase64String( buf );
				}
			}
			return base64Images_[index];
		}
		private string Base64Image_OK => GetResourceImageInBase64( "ok.gif", 0 );
		private string Base64Image_Error => GetResourceImageInBase64( "error.gif", 1 );
		private string Base64Image_Plus => GetResourceImageInBase64( "plus.gif", 2 );
		private string Base64Image_Minus => GetResourceImageInBase64( "minus.gif", 3 );

		private void ReportDialogLoad(object sender, System.EventArgs e)
		{
			using ( var memStream = new MemoryStream() )
			{
				// The report XML goes into memStream first; after the flush it is rewound and read
				// back as the transform input.
				var tempWriter = new XmlTextWriter( memStream, System.Text.Encoding.UTF8 );
				tempWriter.Formatting = System.Xml.Formatting.Indented;
				tempWriter.WriteStartDocument( false );
				try
				{
					tempWriter.WriteStartElement( "Report" );
					// The host drawing is written first, then one section per entry of
					// XrefFullPaths.
					BuildSection( tempWriter, true, 
						this.engine_.XrefHostPath, 
						this.engine_.XrefHostError );

					foreach( string argsFileName in this.engine_.XrefFullPaths.Keys )
						BuildSection( tempWriter, false, argsFileName, 
							this.engine_.XrefFullPaths[argsFileName] as string );

					tempWriter.WriteEndElement();
					// Flushing here makes sure every element is in memStream before it is rewound
					// and transformed.
					tempWriter.Flush();

					var myXslTrans = new XslCompiledTransform();
					// reading the XSLT file kept in Local-resources and loading this to the 
					//XslCompiledTransform instance
					var reader = new XmlTextReader( LocalResources.XSLTFile1,
						XmlNodeType.Document, null );
					// Load the Tranform file from the embedded resource
					myXslTrans.Load( reader );

					var outputString = new StringBuilder();
					var xws = new XmlWriterSettings();
					// Leaving out the XML declaration keeps the output plain HTML for
					// DocumentText.
					xws.OmitXmlDeclaration = true;
					var output = XmlWriter.Create( outputString, xws );

					var xslarg = new XsltArgumentList();

					//Assiging the parameters values 
					xslarg.AddParam( "DrawingHeader", "", LocalResources.DrawingHeader );
					// The stylesheet gets localized headers and the icon data URIs as parameters,
					// with no namespace.
					xslarg.AddParam( "PathHeader", "", LocalResources.PathHeader );
					xslarg.AddParam( "Base64Image_OK", "", Base64Image_OK );
					xslarg.AddParam( "Base64Image_Error", "", Base64Image_Error );
					xslarg.AddParam( "Base64Image_Plus", "", Base64Image_Plus );
					xslarg.AddParam( "Base64Image_Minus", "", Base64Image_Minus );

					// The reader has to start at the beginning of the document that was just
					// written.
					memStream.Position = 0;
					var xPathDoc = new XmlTextReader( memStream );
					myXslTrans.Transform( xPathDoc, xslarg, output );

					reader.Close();
					output.Flush();
					this.reportWebBrowser.DocumentText = outputString.ToString();
					output.Close();
				}
				finally
				{
					if ( tempWriter != null )
					{
						tempWriter.Flush();
						tempWriter.Close();
						tempWriter = null;
					}
				}
			}
		}

		/// <summary>
		/// Skips null names and any name of three characters or fewer, such as "C:\". A non-empty
		/// error marks the drawing as Fail and uses the error as its text. Otherwise the log is
		/// read from the same path with a ".adt" extension; if opening it throws IOException, which
		/// includes a missing file, the drawing is also marked Fail.
		/// </summary>
		private void BuildSection(XmlTextWriter writer, bool expandSection, 
			string filename, string error)
		{
			if ( filename == null || filename.Length <= 3 )
				return;

			StreamReader reader = null;
			try
			{
				// base name of the drawing that was repaired
				string shortFileName= System.IO.Path.GetFileName( filename );
				// path to the log file of recovered drawing
				string logFileName= System.IO.Path.ChangeExtension(filename, ".adt");
				writer.WriteStartElement( "Drawing" );
				writer.WriteAttributeString( "name", shortFileName );
				writer.WriteAttributeString( "path", System.IO.Path.GetDirectoryName(filename));
				writer.WriteAttributeString( "logtitle", LocalResources.DrawingRecoverLog );
				if ( error != null && error.Length != 0 /*failed*/ )
				{
					writer.WriteAttributeString( "status", "Fail" );
					// repair did not return success: 
					// show the statuss'es reason as error message:
					writer.WriteString( error );
				}
				else
				{
					try { reader= new StreamReader( logFileName, System.Text.Encoding.UTF8 ); }
					catch( IOException ) { reader= null; }

					if ( reader== null )
					{
						writer.WriteAttributeString( "status", "Fail" );
						writer.WriteString( LocalResources.LogFileNotFoundError );
					}
					else
					{
						writer.WriteAttributeString( "status", "Success" );
						// OK for this drawing
						writer.WriteStartElement( "Log" );
						// writing the log-file-data onto the web-page object
						var log = new StringBuilder();
						bool blankLineWritten = false;
						for ( ; ; ) {
							string s = reader.ReadLine();
							if ( s == null )
								break;
							// Any log line that contains a backslash or forward slash is left out
							// of the report.
							if ( s.Contains( "\\" ) || s.Contains( "/" ) )
								continue;
							// Blank or whitespace-only lines are collapsed into one, so three
							// blank lines in a row come out as a single blank line.
							if ( s.Length == 0 || s.Trim().Length == 0 ) {
								if ( blankLineWritten )
									continue;
								blankLineWritten = true;
							} else
								blankLineWritten = false;
							log.Append( s + Environment.NewLine );
						}
						// If no lines are kept, the Log element is written empty.
						if ( log.Length > 0 )
							writer.WriteString( log.ToString() );
						writer.WriteEndElement();
					}
				}
				writer.WriteEndElement();
			}
			finally
			{
				// The reader is closed even when writing the section throws.
				if ( reader != null )
					reader.Close();
			}
		}

		private void btnClipBoardClick(object sender, System.EventArgs e)
		{
			// OuterText copies the rendered text of the report, not its HTML markup.
			string text= this.reportWebBrowser.Document.Body.OuterText;
			Clipboard.Clear();
			Clipboard.SetText( text );
		}

		private void btnCloseClick(object sender, System.EventArgs e)
		{
			this.Close();
		}

		private void btnHelpClick(object sender, System.EventArgs e)
		{
			this.helpProvider_.InvokeHelp();
		}

		private void ReportLogDialog_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			if ( e.KeyCode == Keys.F1 )
				this.helpProvider_.InvokeHelp();
		}

		private void reportWebBrowser_Navigating(object sender, System.Windows.Forms.WebBrowserNavigatingEventArgs e)
		{
			if (e.Url.ToString() == "http://toggle/") 
			{
				HtmlDocument htmlDocument = this.reportWebBrowser.Document;
				if (htmlDocument != null) 
				{
					HtmlElement activeElement = htmlDocument.ActiveElement;
					if (activeElement != null) 
					{
						string expandSectionElement = activeElement.Id;
						string detailSectionId = expandSectionElement.Substring( 0, expandSectionElement.Length - 1 );
						if ( detailSectionId != null ) 
						{
							this.currentElement_ = htmlDocument.GetElementById(detailSectionId);
							string styleAttribute= this.currentElement_.Style;
							string prevStyle= activeElement.Style;
							// The plus icon marks a collapsed section and the minus icon an
							// expanded one; the variable names are the other way round from how
							// they are used.
							string expandedStyle = "cursor: hand;" +
								"background:URL(\"" + Base64Image_Plus + "\");" +
								"width: 16;height: 16;";
							string collapsedStyle = "cursor: hand;" +
								"background:URL(\"" + Base64Image_Minus + "\");" +
								"width: 16;height: 16;";
							// A style containing "none" means the section is hidden now, so it is
							// shown and its icon switched to minus; otherwise it is hidden and the
							// icon switched to plus.
							if ( styleAttribute != null && styleAttribute.Contains("none") ) 
							{
								activeElement.Style = collapsedStyle;
								this.currentElement_.Style = "display:\"inline\";" +
									"margin: 14px; font-size:12; font-fmaily: verdana;";
							} 
							else 
							{
								activeElement.Style = expandedStyle;
								this.currentElement_.Style = "display: \"none\";" +
									"margin: 14px; font-size:12; font-fmaily: verdana;";
							}
						}
					}
				}
				// Cancelling keeps the browser on the report instead of trying to load the toggle
				// URL.
				e.Cancel = true;
			}
		}

		protected override void Dispose( bool disposing )
		{
			// Managed components are disposed only on an explicit Dispose call, not during
			// finalization.
			if( disposing )
			{
				if( components != null )
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportLogDialog));
			this.reportWebBrowser = new System.Windows.Forms.WebBrowser();
			this.clipboardButton = new System.Windows.Forms.Button();
			this.imageList = new System.Windows.Forms.ImageList(this.components);
			this.closeButton = new System.Windows.Forms.Button();
			this.helpButton = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// reportWebBrowser
			// 
			resources.ApplyResources(this.reportWebBrowser, "reportWebBrowser");
			this.reportWebBrowser.Name = "reportWebBrowser";
			this.reportWebBrowser.ScriptErrorsSuppressed = true;
			this.reportWebBrowser.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.reportWebBrowser_Navigating);
			// 
			// clipboardButton
			// 
			resources.ApplyResources(this.clipboardButton, "clipboardButton");
			this.clipboardButton.ImageList = this.imageList;
			this.clipboardButton.Name = "clipboardButton";
			this.clipboardButton.UseVisualStyleBackColor = true;
			this.clipboardButton.Click += new System.EventHandler(this.btnClipBoardClick);
			// 
			// imageList
			// 
			this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
			this.imageList.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList.Images.SetKeyName(0, "1_COPY.ico");
			// 
			// closeButton
			// 
			resources.ApplyResources(this.closeButton, "closeButton");
			this.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.closeButton.Name = "closeButton";
			this.closeButton.UseVisualStyleBackColor = true;
			this.closeButton.Click += new System.EventHandler(this.btnCloseClick);
			// 
			// helpButton
			// 
			resources.ApplyResources(this.helpButton, "helpButton");
			this.helpButton.Name = "helpButton";
			this.helpButton.UseVisualStyleBackColor = true;
			this.helpButton.Click += new System.EventHandler(this.btnHelpClick);
			// 
			// ReportLogDialog
			// 
			this.AcceptButton = this.closeButton;
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.closeButton;
			this.Controls.Add(this.helpButton);
			this.Controls.Add(this.closeButton);
			this.Controls.Add(this.clipboardButton);
			this.Controls.Add(this.reportWebBrowser);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ReportLogDialog";
			this.ShowInTaskbar = false;
			this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.ReportLogDialog_KeyDown);
			this.Load += new System.EventHandler(this.ReportDialogLoad);
			this.ResumeLayout(false);

		}
		#endregion
		/// <summary>
		/// These controls are created and wired to their handlers in InitializeComponent.
		/// </summary>
		private System.Windows.Forms.WebBrowser reportWebBrowser;
		private System.Windows.Forms.Button clipboardButton;
		private System.Windows.Forms.Button closeButton;
		private System.Windows.Forms.Button helpButton;
		private System.Windows.Forms.ImageList imageList;
	}
}
