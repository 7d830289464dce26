/*
 * Immutable holder for one volume allotment's maximum, amount used and expiry, set once by the
 * internal constructor and exposed through IExpirableVolume2.
 */
using System;
using ACLicInf;

namespace Galtarix.Licensing {
  internal class ExpirableVolume: IExpirableVolume2 {
    internal ExpirableVolume( long volumeMax, long volumeCurrent, DateTime expires ) {
      this.VolumeMax = volumeMax;
      this.VolumeCurrent = volumeCurrent;
      this.Expires = expires;
    }

#region IExpirableVolume2 Members

    public long VolumeMax { get; private set; }

    public DateTime Expires { get; private set; }

    public long VolumeCurrent { get; private set; }

#endregion
  }
}
