using System;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
  /// <summary>
  /// Argumements for the ExportLayoutBegin and ExportLayoutEnd events
  /// </summary>
  public sealed class ExportLayoutEventArgs : EventArgs
  {
    /// <summary>
    /// Both databases are held as passed in; nothing here opens, disposes or checks them for null.
    /// </summary>
    private Database _sourceDb;
    private Database _targetDb;
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="sourceDb">Database of the Layout Tab</param>
    /// <param name="targetDb">Database that the Layout is being exported into</param>
    public ExportLayoutEventArgs(Database sourceDb, Database targetDb)
    {
      // The source and target are fixed at construction so handlers of the begin and end events
      // see the same pair.
      _sourceDb = sourceDb;
      _targetDb = targetDb;
    }
    /// <summary>
    /// Database of the Layout tab that is being exported
    /// </summary>
    public Database SourceDatabase { get { return _sourceDb; } }

    /// <summary>
    /// Database that the layout is being exported to.
    /// </summary>
    public Database TargetDatabase { get { return _targetDb; } }
  }
}
