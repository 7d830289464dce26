/*
 * Wraps a reporting batch field; Name and Value read and write straight through to it with no
 * copying or checks, so a null wrapped object makes every access throw.
 */
using Galtarix.Capture.Reporting.Interfaces;
namespace Galtarix.Capture.Reporting
{
  public class BatchField : IBatchField
  {
    private readonly Galtarix.Reporting.Integration.IBatchField _implementation;

    internal BatchField(Galtarix.Reporting.Integration.IBatchField item) { _implementation = item; }

    public string Name
    {
      get { return _implementation.Name; }
      set { _implementation.Name = value; }
    }

    public string Value
    {
      get { return _implementation.Value; }
      set { _implementation.Value = value; }
    }
  }
}
