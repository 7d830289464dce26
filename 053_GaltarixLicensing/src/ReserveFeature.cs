/*
 * Immutable pairing of a reserved feature count with its expiry, set by the internal constructor
 * and read through IReserveFeature.
 */
using System;
using ACLicInf;

namespace Galtarix.Licensing {
  internal class ReserveFeature: IReserveFeature {
    internal ReserveFeature( long featureCountCurrent, DateTime expires ) {
      this.FeatureCountCurrent = featureCountCurrent;
      this.Expires = expires;
    }

    public DateTime Expires { get; private set; }

    public long FeatureCountCurrent { get; private set; }
  }
}
