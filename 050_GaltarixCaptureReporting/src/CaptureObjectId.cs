/*
 * Normalises object ids to braced GUID text; FormatPossiblyNull maps null or empty to null instead
 * of throwing.
 */
using System;

namespace Galtarix.Capture.Reporting
{
  class CaptureObjectId
  {
    public static string Format(string id)
    {
      return new Guid(id).ToString("B");
    }

    public static string FormatPossiblyNull(string id)
    {
      return string.IsNullOrEmpty(id) ? null : Format(id);
    }
  }
}
