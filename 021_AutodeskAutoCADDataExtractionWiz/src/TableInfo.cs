/*
 * Holds the layout settings a table is built from: the data, the title, and the row heights, text
 * heights, margins and text styles derived from a table style. Assigning TableStyle opens the
 * style in the working database and copies every derived value at once, so those values change
 * only when the style is assigned again. The constructor assigns the style before the data and
 * title. As a result, HasTitleRow and HasHeaderRow start out from the style's suppression flags
 * and can be overridden afterwards.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using System.Data;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
  public class TableInfo
  {
    private bool m_bHasTitleRow;
    private bool m_bHasHeaderRow;

    public bool HasTitleRow
    {
      get { return this.m_bHasTitleRow; }
      set { this.m_bHasTitleRow = value; }
    }

    public bool HasHeaderRow
    {
      get { return this.m_bHasHeaderRow; }
      set { this.m_bHasHeaderRow = value; }
    }

    public string Title { get { return this.m_strTitle; } set { this.m_strTitle = value; } }

    private ObjectId m_tableStyleId;

    public ObjectId TableStyle
    {
      get { return this.m_tableStyleId; }
      set
      {
        this.m_tableStyleId = value;
        // The style is opened through the working database's transaction manager and disposed once
        // its values are copied.
        using (TableStyle ts = (TableStyle)HostApplicationServices.WorkingDatabase.TransactionManager.GetObject(this.m_tableStyleId, OpenMode.ForRead))
        {
          this.HasTitleRow = !ts.IsTitleSuppressed;
          this.HasHeaderRow = !ts.IsHeaderSuppressed;

          this.TitleTextHeight = ts.TextHeight(RowType.TitleRow);
          this.HeaderTextHeight = ts.TextHeight(RowType.HeaderRow);
          this.DataTextHeight = ts.TextHeight(RowType.DataRow);

          // The margins must be stored before the row heights below, which read them through
          // VerticalPadding.
          this.m_dVerticalMargin = ts.VerticalCellMargin;
          this.m_dHorizontalMargin = ts.HorizontalCellMargin;

          // The row heights are composed of the text height plus the vertical padding.
          // The vertical padding is defined as two "margins" (one at the top and
          // one at the bottom).

          this.m_dRowHeightTitle = VerticalPadding + this.TitleTextHeight * (4.0 / 3.0);
          // Example: a vertical margin of 0.06 and a text height of 0.18 give 0.12 + 0.24 = 0.36.
          this.m_dRowHeightHeader = this.VerticalPadding + this.HeaderTextHeight * (4.0 / 3.0);
          this.m_dRowHeightData = this.VerticalPadding + this.DataTextHeight * (4.0 / 3.0);
          
          this.m_textStyleTitleId = ts.TextStyle(RowType.TitleRow);
          this.m_textStyleHeaderId = ts.TextStyle(RowType.HeaderRow);
          this.m_textStyleDataId = ts.TextStyle(RowType.DataRow);
        }
      }
    }

    private DataTable m_dataTable;
    public DataTable DataTable
    {
      get { return this.m_dataTable; }
      set { this.m_dataTable = value; }
    }

    double m_dVerticalMargin;
    double m_dHorizontalMargin;

    public double VerticalMargin
    {
      get { return this.m_dVerticalMargin; }
    }

    public double HorizontalMargin
    {
      get { return this.m_dHorizontalMargin; }
    }

    public double VerticalPadding
    {
      get { return this.VerticalMargin * 2.0; }
    }

    public double HorizontalPadding
    {
      // Five margins of horizontal padding, the same factor TableBuilder applies to cell margins.
      get { return this.HorizontalMargin * 5.0; }
    }

    // Row heights

    double m_dRowHeightTitle;
    double m_dRowHeightHeader;
    double m_dRowHeightData;

    // Text heights
    double m_dTextHeightTitle;
    double m_dTextHeightHeader;
    double m_dTextHeightData;

    public double TitleTextHeight { get { return this.m_dTextHeightTitle; } set { this.m_dTextHeightTitle = value; } }
    public double HeaderTextHeight { get { return this.m_dTextHeightHeader; } set { this.m_dTextHeightHeader = value; } }
    public double DataTextHeight { get { return this.m_dTextHeightData; } set { this.m_dTextHeightData = value; } }

    /// <summary>
    /// Row heights are read-only and set only by the TableStyle setter, so changing a text height
    /// afterwards does not change them.
    /// </summary>
    public double TitleRowHeight { get { return this.m_dRowHeightTitle; } }
    public double HeaderRowHeight { get { return this.m_dRowHeightHeader; } }
    public double DataRowHeight { get { return this.m_dRowHeightData; } }

    /// <summary>
    /// Defaults to empty, but the constructor overwrites it with whatever is passed, including
    /// null.
    /// </summary>
    private string m_strTitle = "";

    // Text styles
    private ObjectId m_textStyleTitleId;
    private ObjectId m_textStyleHeaderId;
    private ObjectId m_textStyleDataId;

    public ObjectId TitleTextStyle
    {
      get { return this.m_textStyleTitleId; }
    }

    public ObjectId HeaderTextStyle
    {
      get { return this.m_textStyleHeaderId; }
    }

    public ObjectId DataTextStyle
    {
      get { return this.m_textStyleDataId; }
    }

    public TableInfo(ObjectId tableStyleId, DataTable dt, string strTitle)
    {
      this.TableStyle = tableStyleId;
      this.DataTable = dt;
      this.Title = strTitle;
    }
  }
}
