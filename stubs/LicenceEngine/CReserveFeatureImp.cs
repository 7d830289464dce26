// Stands in for the licence engine's feature reservation (SALicImpLib).
using System;

namespace Galtarix.SAL.SALicImpLib
{
    public interface CReserveFeatureImp
    {
        DateTime Expires { get; }
        int CurrentCount { get; }
    }
}
