/*
 * Turns a service string into an enum value, ignoring case, and falls back to defaultValue for
 * null, empty or unparsable text.
 */
using System;

namespace Autodesk.AutoCAD.WebServices.Clients.RaaS
{
  using Autodesk.AutoCAD.Internal;
  using System;
  using System.Security.Cryptography;

  static class RaaSEnumParser
  {
    public static T ParseEnum<T>(string enumValue, T defaultValue = default(T))
    {
      if (string.IsNullOrEmpty(enumValue))
      {
        return defaultValue;
      }
      try
      {
        return (T)System.Enum.Parse(typeof(T), enumValue, true);
      }
      catch
      {
        return defaultValue;
      }
    }
  }
}
