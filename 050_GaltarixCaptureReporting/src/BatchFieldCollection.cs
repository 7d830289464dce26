/*
 * Collects batch fields for BatchSession.Close, which passes the inner list to the reporting
 * layer.
 */
using System.Collections.Generic;
using Galtarix.Capture.Reporting.Interfaces;
namespace Galtarix.Capture.Reporting
{
  public class BatchFieldCollection : IBatchFieldCollection
  {
    internal List<Galtarix.Reporting.Integration.IBatchField> Implementation = new List<Galtarix.Reporting.Integration.IBatchField>();

    /// <summary>
    /// The field is stored before the wrapper is returned, so later edits through the wrapper
    /// change the stored field.
    /// </summary>
    public IBatchField AddBatchField(string name, string value)
    {
      var obj = Galtarix.Reporting.Integration.Reporting.CreateBatchField(name, value);
      Implementation.Add(obj);
      return new BatchField(obj);
    }
  }
}
