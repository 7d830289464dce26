/*
 * Tracks which licenses one host's connected station holds, and keeps usage counts so that a
 * license goes back to the interface only when its last use is released. Plain feature licenses
 * are counted per id. Licenses in an equivalency group are folded into one held entry per group.
 * Clustered or shared licenses keep the count last requested per id. The feature and equivalency
 * tables share the featureLicenseCounts lock, the clustered counts and client list share the
 * clusteredLicenseCounts lock, and clustered licenses are dropped when the last client
 * unregisters.
 */
using Galtarix.SAL.Inf;
using Galtarix.SAL.Common;
using ACLicInf;
using Galtarix.SAL.SALicImpLib;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Galtarix.Licensing
{
	internal class LicenseTracker
	{
		private ILicInterfaceImp licInterfaceImp;

		private string hostName;

		/// <summary>
		/// Maps a feature license id (boxed int) to its number of outstanding acquisitions; this
		/// table's lock also guards equivalentLicenses.
		/// </summary>
		private Hashtable featureLicenseCounts = new Hashtable(53);

		/// <summary>
		/// Maps a clustered or shared license id to the count last requested for it; this
		/// dictionary's lock also guards clients.
		/// </summary>
		private Dictionary<int, int> clusteredLicenseCounts = new Dictionary<int, int>();

		/// <summary>
		/// Maps an equivalency group id to the entry recording the single license actually held for
		/// that group.
		/// </summary>
		private Hashtable equivalentLicenses = new Hashtable(11);

		private List<string> clients = new List<string>();

		internal LicenseTracker(ILicInterfaceImp oImp, string strHostName)
		{
			this.licInterfaceImp = oImp;
			this.hostName = strHostName;
		}

		public override string ToString()
		{
			return this.hostName;
		}

		internal string HostKey
		{
			get { return this.hostName; }
		}

		internal string MachineName
		{
			get { return new SALicSession(this.hostName).MachineName; }
		}

		/// <summary>
		/// Every clustered id is reported with its stored count. Every plain feature id and every
		/// equivalency group is reported with a count of 1, whatever its usage count.
		/// </summary>
		internal ACLicInf.IConnectedStationLicense[] GetConnectedStationLicenses(string stationName)
		{
			List<ACLicInf.IConnectedStationLicense> list = new List<ACLicInf.IConnectedStationLicense>();
			lock (this.clusteredLicenseCounts)
			{
				foreach (KeyValuePair<int, int> keyValuePair in this.clusteredLicenseCounts)
				{
					int key = keyValuePair.Key;
					// A clustered id that belongs to an equivalency group is reported under the
					// name of the license found in the activation, not under its own id.
					int licenseEquivalencyID = this.licInterfaceImp.GetLicenseEquivalencyID(key);
					if (licenseEquivalencyID != -1)
					{
						list.Add(new SALicConnectedStationLicense(stationName, key, this.licInterfaceImp.GetSystemLicenseName(this.licInterfaceImp.FindEquivalentLicenseInActivation(key)), (long)keyValuePair.Value, ConnectedStationType.CLUSTERED));
					}
					else
					{
						list.Add(new SALicConnectedStationLicense(stationName, key, this.licInterfaceImp.GetSystemLicenseName(key), (long)keyValuePair.Value, ConnectedStationType.CLUSTERED));
					}
				}
			}
			lock (this.featureLicenseCounts)
			{
				foreach (object item in this.featureLicenseCounts.Keys)
				{
					int key2 = (int)item;
					list.Add(new SALicConnectedStationLicense(stationName, key2, this.licInterfaceImp.GetSystemLicenseName(key2), 1L, ConnectedStationType.UNCLUSTERED));
				}
				foreach (DictionaryEntry dictionaryEntry in this.equivalentLicenses)
				{
					EquivalentLicenseEntry entry = (EquivalentLicenseEntry)dictionaryEntry.Value;
					list.Add(new SALicConnectedStationLicense(stationName, entry.LicenseId, this.licInterfaceImp.GetSystemLicenseName(this.licInterfaceImp.FindEquivalentLicenseInActivation(entry.LicenseId)), 1L, ConnectedStationType.UNCLUSTERED));
				}
			}
			return list.ToArray();
		}

		/// <summary>
		/// Ids outside a group are released and requested again on every call, and the count is
		/// carried forward: held twice, a third call releases, requests and stores 3.
		/// </summary>
		public void AcquireFeatureLicense(int licenseId, ref int status)
		{
			lock (this.featureLicenseCounts)
			{
				int licenseEquivalencyID = this.licInterfaceImp.GetLicenseEquivalencyID(licenseId);
				if (licenseEquivalencyID != -1)
				{
					if (!this.equivalentLicenses.Contains(licenseEquivalencyID))
					{
						this.equivalentLicenses.Add(licenseEquivalencyID, new EquivalentLicenseEntry());
					}
					EquivalentLicenseEntry entry = (EquivalentLicenseEntry)this.equivalentLicenses[licenseEquivalencyID];
					// Passes the group's currently held id (-1 on first use) and stores whatever
					// id comes back, so one held license covers every member of the group.
					entry.LicenseId = this.licInterfaceImp.UpgradeEquivalentFeatureLicense(licenseId, entry.LicenseId, ref status);
					entry.UsageCount++;
				}
				else
				{
					int num = 0;
					if (this.featureLicenseCounts.Contains(licenseId))
					{
						this.licInterfaceImp.ReleaseFeatureLicense(licenseId);
						num = (int)this.featureLicenseCounts[licenseId];
						this.featureLicenseCounts.Remove(licenseId);
					}
					this.licInterfaceImp.RequestFeatureLicense(licenseId, ref status);
					this.featureLicenseCounts.Add(licenseId, num + 1);
				}
			}
		}

		public void AcquireClusteredLicenses(int licenseId, int count, ref int status)
		{
			int num;
			int num2;
			this.AcquireSharedLicenses(licenseId, count, ref status, out num, out num2);
		}

		/// <summary>
		/// Replaces any count already held for the id rather than adding to it: held 4, a call with
		/// 6 releases the 4, requests 6 and stores 6. A negative count or an id of -1 only
		/// releases, returning -1 with both info values set to -1.
		/// </summary>
		public int AcquireSharedLicenses(int licenseId, int count, ref int status, out int info1, out int info2)
		{
			int result;
			lock (this.clusteredLicenseCounts)
			{
				info1 = -1;
				info2 = -1;
				int num = 0;
				if (this.clusteredLicenseCounts.ContainsKey(licenseId))
				{
					num = this.clusteredLicenseCounts[licenseId];
					this.licInterfaceImp.ReleaseClusteredFeatureLicenses(licenseId, num, ref status);
					this.clusteredLicenseCounts.Remove(licenseId);
				}
				result = -1;
				if (count >= 0 && licenseId != -1)
				{
					try
					{
						result = this.licInterfaceImp.RequestSharedFeatureLicenses(licenseId, count, ref status, out info1, out info2);
						this.clusteredLicenseCounts.Add(licenseId, count);
					}
					catch
					{
						// If the new request throws, tries to win back the previous count using a
						// throwaway status, ignores any failure there, then rethrows the original
						// exception.
						if (num > 0)
						{
							try
							{
								int num2 = 0;
								int num3;
								int num4;
								this.licInterfaceImp.RequestSharedFeatureLicenses(licenseId, num, ref num2, out num3, out num4);
								this.clusteredLicenseCounts.Add(licenseId, num);
							}
							catch
							{
							}
						}
						throw;
					}
				}
			}
			return result;
		}

		/// <summary>
		/// Negative ids are ignored. A count of 3 drops to 2; only when the last use goes is the
		/// license released to the interface.
		/// </summary>
		public void ReleaseFeatureLicense(int licenseId)
		{
			lock (this.featureLicenseCounts)
			{
				if (licenseId >= 0)
				{
					int licenseEquivalencyID = this.licInterfaceImp.GetLicenseEquivalencyID(licenseId);
					if (licenseEquivalencyID != -1)
					{
						if (this.equivalentLicenses.Contains(licenseEquivalencyID))
						{
							EquivalentLicenseEntry entry = (EquivalentLicenseEntry)this.equivalentLicenses[licenseEquivalencyID];
							if (entry.UsageCount > 1)
							{
								entry.UsageCount--;
							}
							else
							{
								int heldLicenseId = entry.LicenseId;
								this.equivalentLicenses.Remove(licenseEquivalencyID);
								// Releases the id the group actually holds, which can differ from
								// the id passed in.
								this.licInterfaceImp.ReleaseFeatureLicense(heldLicenseId);
							}
						}
					}
					else if (this.featureLicenseCounts.Contains(licenseId))
					{
						int num = (int)this.featureLicenseCounts[licenseId];
						if (num > 1)
						{
							this.featureLicenseCounts[licenseId] = num - 1;
						}
						else
						{
							this.featureLicenseCounts.Remove(licenseId);
							this.licInterfaceImp.ReleaseFeatureLicense(licenseId);
						}
					}
				}
			}
		}

		internal void RegisterClient(string clientName)
		{
			lock (this.clusteredLicenseCounts)
			{
				this.clients.Add(clientName);
			}
		}

		internal void UnregisterClient(string clientName)
		{
			lock (this.clusteredLicenseCounts)
			{
				this.clients.Remove(clientName);
				// When no clients remain, all clustered licenses are released; the nested lock
				// taken in ReleaseAllClusteredLicenses succeeds because C# locks are reentrant on
				// the same thread.
				if (this.clients.Count == 0)
				{
					this.ReleaseAllClusteredLicenses();
				}
			}
		}

		internal void RegisterLocalClient()
		{
			this.RegisterClient(StringDecoder.Decode("ᒯᓘᓛᒉᒾᓗᓒᓝᒉᒽᓎᓜᓝ"));
		}

		internal void UnregisterLocalClient()
		{
			this.UnregisterClient(StringDecoder.Decode("ᒯᓘᓛᒉᒾᓗᓒᓝᒉᒽᓎᓜᓝ"));
		}

		[SpecialName]
		internal int ClientCount()
		{
			return this.clients.Count;
		}

		private void ReleaseAllClusteredLicenses()
		{
			lock (this.clusteredLicenseCounts)
			{
				// The keys are copied first because each AcquireClusteredLicenses call removes
				// entries from the dictionary being walked.
				int[] array = new int[this.clusteredLicenseCounts.Count];
				this.clusteredLicenseCounts.Keys.CopyTo(array, 0);
				int[] array2 = array;
				for (int i = 0; i < array2.Length; i++)
				{
					int licenseId = array2[i];
					int status = 0;
					// A count of 0 makes AcquireSharedLicenses release what was held for this id
					// and then request zero.
					this.AcquireClusteredLicenses(licenseId, 0, ref status);
				}
			}
		}

		/// <summary>
		/// UsageCount counts acquisitions across all ids in one group; LicenseId is the id held,
		/// and stays -1 until the first upgrade.
		/// </summary>
		private class EquivalentLicenseEntry
		{
			public int UsageCount;

			public int LicenseId = -1;
		}
	}
}
