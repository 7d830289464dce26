/*
 * Holds a batch's descriptive data in a reporting batch-info object, which RuntimeSession passes
 * to CreateBatch or OpenBatch; every property reads and writes through to it.
 */
using Galtarix.Capture.Reporting.Interfaces;

namespace Galtarix.Capture.Reporting
{  
  public class BatchInfo : IBatchInfo
  {
    internal Galtarix.Reporting.Integration.IBatchInfo Implementation = Galtarix.Reporting.Integration.Reporting.CreateBatchInfo();

    public string Id
    {
      get { return Implementation.Id; }
      // Only Id is normalised: 00112233445566778899aabbccddeeff, for example, is stored as
      // {00112233-4455-6677-8899-aabbccddeeff}, and a non-GUID value throws.
      set { Implementation.Id = CaptureObjectId.Format(value); }
    }

    public string Name
    {
      get { return Implementation.Name; }
      set { Implementation.Name = value; }
    }

    public int Priority
    {
      get { return Implementation.Priority; }
      set { Implementation.Priority = value; }
    }

    public string ClassName
    {
      get { return Implementation.Class; }
      set { Implementation.Class = value; }
    }

    public string ClassDescription
    {
      get { return Implementation.ClassDescription; }
      set { Implementation.ClassDescription = value; }
    }

    public string Description
    {
      get { return Implementation.Description; }
      set { Implementation.Description = value; }
    }
  }
}
