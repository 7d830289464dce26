using System;
using System.CodeDom.Compiler;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.Linq;
using System.Resources;
using Galtarix.Licensing;
using Galtarix.Licensing.SharedData.Properties;
using Galtarix.SAL.Common;
using Microsoft.Practices.TransientFaultHandling;

namespace Galtarix.Licensing
{
	partial class LicenseCacheItem
	{
		
		protected readonly static ConcurrentDictionary<Guid, ConcurrentDictionary<int, LicenseCacheItem>> CacheByActivation;
		
		private readonly object syncRoot;
		
		private string connectionString;
		
		private long commitCount;
		
		private readonly LicenseActivationManager activation;
		
		internal readonly int LicenseId;
		
		private Guid activationId;
		
		private Galtarix.Licensing.SharedData.LicenseUsageDetailCollection usageDetails;
		
		private static Exception lastException;
		
		private DateTime lastPollTime;
		
		private DateTime lastUpdateTime;
		
		public static Exception LastException
		{
			get
			{
				return lastException;
			}
			protected set
			{
				lastException = value;
			}
		}
		
		protected LicenseCacheItem(string connectionString, LicenseActivationManager activation, int licenseId)
		{
			syncRoot = new object();
			LastUpdateTime = DateTime.MinValue;
			ConnectionString = connectionString;
			this.activation = activation;
			LicenseId = licenseId;
			activationId = activation.ActivationData.ActivationId;
		}
		
		public string ConnectionString
		{
			get
			{
				return connectionString;
			}
			private set
			{
				connectionString = value;
			}
		}
		
		public string TenantCode
		{
			get
			{
				return activation.TenantCode;
			}
		}
		
		public string ServerId
		{
			get
			{
				return activation.ServerId;
			}
		}
		
		private DateTime LastPollTime
		{
			get
			{
				return lastPollTime;
			}
			set
			{
				lastPollTime = value;
			}
		}
		
		public Galtarix.Licensing.SharedData.LicenseUsageDetailCollection UsageDetails
		{
			get
			{
				if (usageDetails == null)
				{
					return null;
				}
				return usageDetails.Clone();
			}
			private set
			{
				usageDetails = value;
			}
		}
		
		public DateTime LastUpdateTime
		{
			get
			{
				return lastUpdateTime;
			}
			private set
			{
				lastUpdateTime = value;
			}
		}
		
		public long CommitCount
		{
			get
			{
				return commitCount;
			}
		}
		
		public static LicenseCacheItem GetOrCreate(string connectionString, LicenseActivationManager activation, int licenseId)
		{
			LicenseCacheItem existingItem = Find(activation, licenseId);
			if (existingItem != null && existingItem.activationId == activation.ActivationData.ActivationId)
			{
				return existingItem;
			}
			var newCacheItem = new LicenseCacheItem(connectionString, activation, licenseId);
			ConcurrentDictionary<int, LicenseCacheItem> items = GetActivationItems(activation);
			return items.AddOrUpdate(licenseId, newCacheItem, (key, existing) =>
			{
				return newCacheItem;
			});
		}
		
		protected static ConcurrentDictionary<int, LicenseCacheItem> GetActivationItems(LicenseActivationManager activation)
		{
			ConcurrentDictionary<int, LicenseCacheItem> items;
			if (CacheByActivation.TryGetValue(activation.InstanceId, out items))
			{
				return items;
			}
			items = CacheByActivation.AddOrUpdate(activation.InstanceId, new ConcurrentDictionary<int, LicenseCacheItem>(), (key, existing) =>
			{
				return existing;
			});
			return items;
		}
		
		protected static LicenseCacheItem Find(LicenseActivationManager activation, int licenseId)
		{
			ConcurrentDictionary<int, LicenseCacheItem> items;
			LicenseCacheItem item;
			if (CacheByActivation.TryGetValue(activation.InstanceId, out items) && items.TryGetValue(licenseId, out item))
			{
				return item;
			}
			return null;
		}
		
		protected static void Remove(LicenseCacheItem item)
		{
			RemoveEntry(item.activation.InstanceId, item.LicenseId);
		}
		
		protected static void RemoveEntry(Guid instanceId, int licenseId)
		{
			ConcurrentDictionary<int, LicenseCacheItem> items;
			LicenseCacheItem removedItem;
			if (CacheByActivation.TryGetValue(instanceId, out items))
			{
				items.TryRemove(licenseId, out removedItem);
				if (items.Count == 0)
				{
					CacheByActivation.TryRemove(instanceId, out items);
					if (items != null && items.Count > 0)
					{
						CacheByActivation.TryAdd(instanceId, items);
					}
				}
			}
		}
		
		public static IEnumerable<LicenseCacheItem> GetAll()
		{
			return CacheByActivation.SelectMany((activationEntry) =>
			{
				return activationEntry.Value;
			}, (activationEntry, itemEntry) =>
			{
				return itemEntry.Value;
			}).ToList<LicenseCacheItem>();
		}
		
		public static void Invalidate(string connectionString, LicenseActivationManager activation, bool force = false)
		{
			ConcurrentDictionary<int, LicenseCacheItem> items;
			items = GetActivationItems(activation);
			foreach (LicenseCacheItem item in items.Values)
			{
				item.Refresh(force);
			}
		}
		
		public static bool AnyInvalid()
		{
			return GetAll().Aggregate(false, (result, item) =>
			{
				return result | item.Refresh(false);
			});
		}
		
		static LicenseCacheItem()
		{
			CacheByActivation = new ConcurrentDictionary<Guid, ConcurrentDictionary<int, LicenseCacheItem>>();
		}
	}

	internal interface ILicensingSettings
	{
		string ConnectionString
		{
			get;
		}
		
		void Log(Logger.LogType type, Exception exception, string message);
		
		bool IsMultiTenant
		{
			get;
		}
		
		string ServerId
		{
			get;
		}
		
		string TenantCode
		{
			get;
		}
		
		string Deployment
		{
			get;
		}
		
		bool IsGaltarixHosted
		{
			get;
		}
		
		bool IsTotalAgility
		{
			get;
		}
		
		string ServerListXml
		{
			get;
			set;
		}
		
		RetryPolicy SqlRetryPolicy
		{
			get;
		}

	}

	internal interface ICommitCounter : IDisposable
	{
		long ReadCommitCount();
		
		long? ExpectedCommitCount
		{
			get;
		}

	}

}
namespace Galtarix.Licensing.SharedData
{
	public enum VolumeType
	{
		Station,
		Absolute,
		Periodic,
		Expiring,
		StationReserve
	}
}
namespace Galtarix.Licensing
{
	class LicenseCheckWorker : SABackgroundWorker
	{
		
		private int instanceId;
		
		public LicenseCheckWorker(TimeSpan oPollingInterval, int instanceId) : base(oPollingInterval)
		{
			this.instanceId = instanceId;
		}
		
		protected override bool DoWork()
		{
			bool changed;
			do
			{
				Stopwatch stopwatch = new Stopwatch();
				stopwatch.Start();
				changed = CheckCacheItems();
				stopwatch.Stop();
				if (changed)
				{
					if (base.GetIsStopping())
					{
						Logger.Log(Logger.LogType.Debug, string.Format(Resources.WorkerStoppingMessage, base.GetType().Name));
					}
					else if (stopwatch.Elapsed > m_oPollingInterval)
					{
						LicenseService.ScheduleWorker();
					}
				}
			}
			while (!base.GetIsStopping() && changed);
			return changed;
		}
		
		private static bool CheckCacheItems()
		{
			return LicenseCacheItem.AnyInvalid();
		}
		
		protected override void HandleException(Exception exception)
		{
			Logger.Log(exception);
		}
		
		protected override string GetBackgroundThreadName()
		{
			return string.Format(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒭᓋᒯᓕᓞᓜᓑᓎᓛᓤᒙᓦ"), instanceId);
		}
	}
}
namespace Galtarix.Licensing.SharedData.Properties
{
	[GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
	[DebuggerNonUserCode]
	class Resources
	{
		
		private static ResourceManager resourceManager;
		
		private static CultureInfo resourceCulture;
		
		internal Resources()
		{
		}
		
		internal static ResourceManager ResourceManager
		{
			get
			{
				if (object.ReferenceEquals(resourceManager, null))
				{
					ResourceManager manager = new ResourceManager(StringDecoder.Decode("ᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒼᓑᓊᓛᓎᓍᒭᓊᓝᓊᒗᒹᓛᓘᓙᓎᓛᓝᓒᓎᓜᒗᒻᓎᓜᓘᓞᓛᓌᓎᓜ"), typeof(Resources).Assembly);
					resourceManager = manager;
				}
				return resourceManager;
			}
		}
		
		internal static CultureInfo Culture
		{
			get
			{
				return resourceCulture;
			}
			set
			{
				resourceCulture = value;
			}
		}
		
		internal static string Message1
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒪᓍᓍᓎᓍᒯᓕᓞᓜᓑᓎᓛ"), resourceCulture);
			}
		}
		
		internal static string Message2
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒼᓝᓊᓛᓝ"), resourceCulture);
			}
		}
		
		internal static string Message3
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒫᓊᓌᓔᓐᓛᓘᓞᓗᓍᒼᓝᓘᓙ"), resourceCulture);
			}
		}
		
		internal static string Message4
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᓜᒷᓘᓝᒭᓒᓜᓙᓘᓜᓎᓍ"), resourceCulture);
			}
		}
		
		internal static string Message5
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒭᓎᓕᓎᓝᓎᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᓀᓒᓝᓑᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᓜ"), resourceCulture);
			}
		}
		
		internal static string Message6
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒭᓎᓕᓎᓝᓎᒷᓘᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᓀᓒᓝᓑᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᓜ"), resourceCulture);
			}
		}
		
		internal static string Message7
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒭᓎᓕᓎᓝᓎᒷᓘᒪᓌᓝᓒᓟᓊᓝᓒᓘᓗᓀᓒᓝᓑᒾᓜᓊᓐᓎ"), resourceCulture);
			}
		}
		
		internal static string Message8
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒮᓛᓛᓘᓛᒼᓝᓛᓊᓝᓎᓐᓢᒬᓕᓎᓊᓗᓞᓙ"), resourceCulture);
			}
		}
		
		internal static string Message9
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒯᓎᓊᓝᓞᓛᓎᓜᒲᓗᒮᓚᓞᓒᓟᓊᓕᓎᓗᓌᓢᒷᓘᓝᒼᓞᓙᓙᓘᓛᓝᓎᓍ"), resourceCulture);
			}
		}
		
		internal static string Message10
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒲᓗᓟᓊᓕᓒᓍᒾᓜᓎᒼᓝᓊᓝᓒᓘᓗᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), resourceCulture);
			}
		}
		
		internal static string Message11
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒲᓗᓟᓊᓕᓒᓍᒾᓜᓎᒿᓘᓕᓞᓖᓎᒵᓒᓌᓎᓗᓜᓎᒲᓍ"), resourceCulture);
			}
		}
		
		internal static string Message12
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒹᓎᓗᓍᓒᓗᓐᒾᓜᓎᒯᓕᓞᓜᓑᒯᓊᓒᓕᓎᓍ"), resourceCulture);
			}
		}
		
		internal static string WorkerStoppingMessage
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒼᓝᓘᓙᓙᓒᓗᓐᓀᓒᓝᓑᒶᓘᓛᓎᓀᓘᓛᓔ"), resourceCulture);
			}
		}
		
		internal static string Message13
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒼᓝᓘᓙᓙᓒᓗᓐᓀᓒᓝᓑᒾᓗᓏᓕᓞᓜᓑᓎᓍᒭᓊᓝᓊ"), resourceCulture);
			}
		}
		
		internal static string Message14
		{
			get
			{
				return ResourceManager.GetString(StringDecoder.Decode("ᒽᓘᓘᒫᓞᓜᓢᒽᓘᒼᓝᓊᓛᓝᒶᓘᓛᓎᒯᓕᓞᓜᓑᓎᓛᓜ"), resourceCulture);
			}
		}
	}

}
namespace Galtarix.Licensing
{
	static class StringDecoder
	{
		
		internal static string Decode(string text)
		{
			char[] chars = text.ToCharArray();
			int index = chars.Length;
			while (index > 0)
			{
				index--;
				chars[index] = (char)(chars[index] - 5225);
			}
			return string.Intern(new string(chars));
		}
	}

}
