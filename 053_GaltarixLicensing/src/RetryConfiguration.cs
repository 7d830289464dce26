/*
 * Holds process-wide retry, lock and cache settings, read once from appSettings, plus the retry
 * policy that CounterRecord's connections use. The static constructor runs LoadConfiguration
 * before any member is first used. Each setting falls back to a fixed default when its key is
 * missing, empty or unparsable. SqlRetryPolicy is worked out again on every access rather than
 * cached.
 */
using System;
using System.Configuration;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling.AzureStorage;
using Microsoft.Practices.TransientFaultHandling;

namespace Galtarix.Licensing
{
    internal class RetryConfiguration
    {
        /// <summary>
        /// Default one minute; WorkerScheduler also uses it as the interval for new check workers.
        /// </summary>
        private static TimeSpan retryDelay;

        /// <summary>
        /// Default 4; WorkerScheduler also uses it as the cap on how many workers it creates.
        /// </summary>
        private static int maxRetryCount;

        private static TimeSpan cacheExpiry;

        private static TimeSpan lockTimeout;

        private static bool useDefaultRetryPolicy;

        public static TimeSpan RetryDelay
        {
            get
            {
                return retryDelay;
            }
            protected set
            {
                retryDelay = value;
            }
        }

        public static int MaxRetryCount
        {
            get
            {
                return maxRetryCount;
            }
            protected set
            {
                maxRetryCount = value;
            }
        }

        public static TimeSpan CacheExpiry
        {
            get
            {
                return cacheExpiry;
            }
            protected set
            {
                cacheExpiry = value;
            }
        }

        public static TimeSpan LockTimeout
        {
            get
            {
                return lockTimeout;
            }
            protected set
            {
                lockTimeout = value;
            }
        }

        public static bool UseDefaultRetryPolicy
        {
            get
            {
                return useDefaultRetryPolicy;
            }
            protected set
            {
                useDefaultRetryPolicy = value;
            }
        }

        static RetryConfiguration()
        {
            LoadConfiguration();
        }

        /// <summary>
        /// Picks a policy in this order. First comes the environment's own policy, when
        /// IsTotalAgility is set and the environment supplies one. Next comes the library's
        /// configured default SQL command policy. If that throws, a fixed fallback is used.
        /// </summary>
        public static RetryPolicy SqlRetryPolicy
        {
            get
            {
                ILicensingSettings settings = LicenseEnvironmentProvider.Environment;
                if (settings.IsTotalAgility)
                {
                    RetryPolicy sqlRetryPolicy = settings.SqlRetryPolicy;
                    if (sqlRetryPolicy != null)
                    {
                        return sqlRetryPolicy;
                    }
                }
                try
                {
                    return RetryPolicyFactory.GetDefaultSqlCommandRetryPolicy();
                }
                catch (Exception)
                {
                }
                // The fallback allows up to 5 retries. The first wait is 1 second and each later
                // wait is 2 seconds longer, giving waits of 1, 3, 5, 7 and 9 seconds. Errors are
                // classified with the storage strategy.
                Incremental strategy = new Incremental(5, TimeSpan.FromSeconds(1), TimeSpan.FromSeconds(2));
                RetryPolicy<StorageTransientErrorDetectionStrategy> result = new RetryPolicy<StorageTransientErrorDetectionStrategy>(strategy);
                return result;
            }
        }

        /// <summary>
        /// Protected so a subclass can reload the settings; each line picks the GetSetting overload
        /// by the type of its default.
        /// </summary>
        protected static void LoadConfiguration()
        {
            LockTimeout = GetSetting(TimeSpan.FromMinutes(5.0), StringDecoder.Decode("ᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒬᓘᓗᓏᓒᓐᓞᓛᓊᓝᓒᓘᓗᒻᓎᓏᓛᓎᓜᓑᒲᓗᓝᓎᓛᓟᓊᓕ"));
            UseDefaultRetryPolicy = GetSetting(true, StringDecoder.Decode("ᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒾᓜᓎᒿᓘᓕᓞᓖᓎᒬᓊᓌᓑᓎ"));
            RetryDelay = GetSetting(TimeSpan.FromMinutes(1.0), StringDecoder.Decode("ᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒿᓘᓕᓞᓖᓎᒯᓕᓞᓜᓑᒲᓗᓝᓎᓛᓟᓊᓕ"));
            MaxRetryCount = GetSetting(4, StringDecoder.Decode("ᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒶᓊᓡᒿᓘᓕᓞᓖᓎᒯᓕᓞᓜᓑᓎᓛᒽᓑᓛᓎᓊᓍᒬᓘᓞᓗᓝ"));
            CacheExpiry = GetSetting(TimeSpan.FromHours(1.0), StringDecoder.Decode("ᒴᓘᓏᓊᓡᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒗᒴᓎᓎᓙᒾᓗᓞᓜᓎᓍᒲᓗᒿᓘᓕᓞᓖᓎᒬᓊᓌᓑᓎᒲᓗᓝᓎᓛᓟᓊᓕ"));
        }

        /// <summary>
        /// bool.TryParse accepts only true or false, in any letter case, so a value such as 1 or
        /// yes falls back to the default.
        /// </summary>
        private static bool GetSetting(bool defaultValue, string key)
        {
            string value = ReadAppSetting(key);
            if (!string.IsNullOrEmpty(value))
            {
                bool result;
                if (bool.TryParse(value, out result))
                {
                    return result;
                }
            }
            return defaultValue;
        }

        private static int GetSetting(int defaultValue, string key)
        {
            string value = ReadAppSetting(key);
            if (!string.IsNullOrEmpty(value))
            {
                int result;
                if (int.TryParse(value, out result))
                {
                    return result;
                }
            }
            return defaultValue;
        }

        /// <summary>
        /// TimeSpan.TryParse reads a bare number as days: 00:02:00 gives two minutes, but 2 gives
        /// two days.
        /// </summary>
        private static TimeSpan GetSetting(TimeSpan defaultValue, string key)
        {
            string value = ReadAppSetting(key);
            if (!string.IsNullOrEmpty(value))
            {
                TimeSpan result;
                if (TimeSpan.TryParse(value, out result))
                {
                    return result;
                }
            }
            return defaultValue;
        }

        /// <summary>
        /// AppSettings.Get returns null for a missing key, and the callers treat that like an empty
        /// value.
        /// </summary>
        private static string ReadAppSetting(string key)
        {
            return ConfigurationManager.AppSettings.Get(key);
        }
    }
}
