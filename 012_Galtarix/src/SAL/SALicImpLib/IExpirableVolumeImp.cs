/*
 * Declares a COM interface, matched by GUID, that exposes a volume maximum, an expiry date and the
 * current volume by dispatch id.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.SAL.SALicImpLib
{
	[ComImport, Guid("08EA6901-E107-4E25-824A-8124950B77C7"), TypeIdentifier]
	public interface IExpirableVolumeImp
	{
		int VolumeMax
		{
			[DispId(1)]
			get;
		}

		DateTime Expires
		{
			[DispId(2)]
			get;
		}

		int VolumeCurrent
		{
			[DispId(3)]
			get;
		}
	}
}
