/*
 * Keeps one usage store per thread: GetContext returns the store this thread set through
 * SetContext, or else a fresh store that is not saved.
 */
using System;

namespace Galtarix.Licensing {
  internal class LicenseContextStore {
    [ThreadStatic]
    static LicenseUsageStore _serializer;

    internal static LicenseUsageStore GetContext( string logsDirectory ) {
      return _serializer ?? new LicenseUsageStore( logsDirectory );
    }

    internal static void SetContext( LicenseUsageStore serializer ) {
      _serializer = serializer;
    }
  }
}
