using System;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling.SqlAzure;

namespace Galtarix.Licensing
{
	internal class TotalAgilityLicenseInfo : ILicensingSettings
	{
		/// <summary>
		/// Computed once per AppDomain in the static constructor, so an assembly that becomes
		/// loadable later is not detected.
		/// </summary>
		private static readonly bool _isTotalAgility;

		static TotalAgilityLicenseInfo()
		{
			// Assembly.Load failures are swallowed by LoadAssembly, so a missing assembly yields
			// false instead of a type-initializer exception.
			_isTotalAgility = null != LoadAssembly(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"));
		}

		/// <returns>
		/// <c>true</c> if the application is running in a Agility tenant, respectively; otherwise <c>false</c>.
		/// </returns>
		public bool IsTotalAgility { get { return _isTotalAgility; } }

		/// <returns>
		/// <c>true</c> if the application is running in a multitenant Agility tenant; otherwise <c>false</c>.
		/// </returns>
		public bool IsMultiTenant { get { return GetBoolSetting(StringDecoder.Decode("ᒲᓜᒶᓞᓕᓝᓒᓝᓎᓗᓊᓗᓝᒭᓎᓙᓕᓘᓢᓖᓎᓗᓝ")); } }

		/// <summary>
		/// Connection string for Kappi database.
		/// </summary>
		public string ConnectionString
		{
			get
			{
				// Multi-tenant and hosted deployments use one setting, other platform installs a
				// second one, and outside the platform the result is empty.
				return IsTotalAgility
						   ? IsMultiTenant || IsGaltarixHosted
								 ? GetStringSetting(StringDecoder.Decode("ᒽᓎᓗᓊᓗᓝᒭᒫᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒼᓝᓛᓒᓗᓐ"))
								 : GetStringSetting(StringDecoder.Decode("ᒶᓊᓒᓗᒭᒫᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒼᓝᓛᓒᓗᓐ"))
						   : string.Empty;
			}
		}

		/// <summary>
		/// Connection string of the main database.
		/// </summary>
		public string DefaultConnectionString()
		{
			return GetStringSetting(StringDecoder.Decode("ᒶᓊᓒᓗᒭᒫᒬᓘᓗᓗᓎᓌᓝᓒᓘᓗᒼᓝᓛᓒᓗᓐ"));
		}

		/// <returns>
		/// The tenant code for the multitenant Kappi as <see cref="string"/>.
		/// </returns>
		public string TenantCode
		{
			get { return IsTotalAgility && (IsMultiTenant || IsGaltarixHosted) ? GetTenantSetting(StringDecoder.Decode("ᒰᓎᓝᒽᓎᓗᓊᓗᓝᒬᓘᓍᓎ")) : string.Empty; }
		}

		/// <summary>
		/// The server id for Kappi 
		/// </summary>
		public string ServerId
		{
			get
			{
				if (IsTotalAgility)
				{
					// Returns null rather than empty when the type or property cannot be resolved
					// by reflection.
					return
						(string)
						GetStaticPropertyValue(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓛᓎᒗᒶᓘᓍᓎᓕ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓛᓎᒗᒶᓘᓍᓎᓕᒗᒰᓕᓘᓋᓊᓕᒼᓎᓝᓝᓒᓗᓐᓜ"), StringDecoder.Decode("ᒼᓎᓛᓟᓎᓛᒲᓍ"));
				}
				return string.Empty;
			}
		}

		/// <returns>
		/// The deployment type, as <see cref="string"/>, if running in a multitenant or hosted agility tenant; otherwise a default value.
		/// </returns>
		public string Deployment
		{
			get
			{
				// Get deployment.
				return IsTotalAgility && (IsMultiTenant || IsGaltarixHosted)
						   ? GetStringSetting(StringDecoder.Decode("ᒭᓎᓙᓕᓘᓢᓖᓎᓗᓝᒽᓢᓙᓎ"))
						   : StringDecoder.Decode("ᒷᒪ");
			}
		}

		/// <summary>
		/// The server list for Kappi
		/// </summary>
		public string ServerListXml
		{
			get
			{
				// Uses ConnectionString, so outside the platform this opens with an empty string
				// and fails.
				using (
					var sqlConnection = new ReliableSqlConnection(
						ConnectionString
						, RetryConfiguration.GetRetryPolicy()
						, RetryConfiguration.GetRetryPolicy()
					))
				{
					sqlConnection.Open();

					using (var command = sqlConnection.CreateCommand())
					{
						command.CommandText = StringDecoder.Decode("ᓕᓒᓌᒰᓎᓝᒼᓎᓛᓟᓎᓛᒲᓗᓏᓘ");
						command.CommandType = System.Data.CommandType.StoredProcedure;
						// The deployment filter is only passed for multi-tenant; hosted
						// single-tenant sends an empty string.
						command.Parameters.Add(new System.Data.SqlClient.SqlParameter(StringDecoder.Decode("ᓙᒭᓎᓙᓕᓘᓢᓖᓎᓗᓝᒽᓢᓙᓎ"), IsMultiTenant ? Deployment : string.Empty));
						using (var reader = sqlConnection.ExecuteCommand<System.Data.IDataReader>(command))
						{
							if (reader.Read())
							{
								// Only the first column of the first row is read; no row yields an
								// empty string.
								return reader.GetString(0);
							}
						}
					}
				}
				return string.Empty;
			}
			set
			{
				using (
					var sqlConnection = new ReliableSqlConnection(
						ConnectionString
						, RetryConfiguration.GetRetryPolicy()
						, RetryConfiguration.GetRetryPolicy()
					))
				{
					sqlConnection.Open();

					using (var command = sqlConnection.CreateCommand())
					{
						command.CommandText = StringDecoder.Decode("ᓕᓒᓌᒼᓎᓝᒼᓎᓛᓟᓎᓛᒲᓗᓏᓘ");
						command.CommandType = System.Data.CommandType.StoredProcedure;
						command.Parameters.Add(new System.Data.SqlClient.SqlParameter(StringDecoder.Decode("ᓙᒲᓗᓏᓘ"), value));
						// Must use the same deployment key as the getter so a written list is read
						// back.
						command.Parameters.Add(new System.Data.SqlClient.SqlParameter(StringDecoder.Decode("ᓙᒭᓎᓙᓕᓘᓢᓖᓎᓗᓝᒽᓢᓙᓎ"), IsMultiTenant ? Deployment : string.Empty));
						sqlConnection.ExecuteCommand(command);
					}
				}
			}
		}

		/// <summary>
		/// Gets the retry policy for transient SQL errors.
		/// </summary>
		public Microsoft.Practices.TransientFaultHandling.RetryPolicy SqlRetryPolicy
		{
			get
			{
				object interval = GetFieldValue(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒮᓛᓛᓘᓛᒱᓊᓗᓍᓕᓒᓗᓐᒗᒻᓎᓝᓛᓢᒽᓢᓙᓎ"), StringDecoder.Decode("ᒭᓊᓝᓊᓋᓊᓜᓎ"));
				// The setting is unboxed directly to short, so a value of any other boxed type
				// throws InvalidCastException.
				short retryCount = (short)GetSetting(StringDecoder.Decode("ᒭᓊᓝᓊᓋᓊᓜᓎᒻᓎᓝᓛᓢᒬᓘᓞᓗᓝ"));
				var parameters = new object[]
						{
							interval,
							retryCount,
						};
				// Picks the method by name and argument count only, so the first overload taking
				// two arguments wins.
				return (Microsoft.Practices.TransientFaultHandling.RetryPolicy)InvokeMatchingMethod(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒮᓛᓛᓘᓛᒱᓊᓗᓍᓕᓒᓗᓐᒗᒻᓎᓝᓛᓢᒱᓊᓗᓍᓕᓎᓛ"), StringDecoder.Decode("ᒼᓎᓝᓞᓙᒻᓎᓝᓛᓢᒹᓘᓕᓒᓌᓢ"), parameters);
			}
		}

		private static object InvokeMatchingMethod(string assembly, string type, string methodName, object[] parameters)
		{
			// Get assembly
			var t = LoadType(assembly, type);
			if (t == null)
				return null;

			// The query is lazy; FirstOrDefault invokes only the first match, and invoked methods
			// must be static because the target is null.
			var methods =
				from methodInfo in t.GetMethods()
				where methodInfo.Name == methodName
				let parameterInfos = methodInfo.GetParameters()
				where parameterInfos.Length == parameters.Length
				select methodInfo.Invoke(null, parameters);

			// Null when no method matches or the type is missing, which makes the caller's cast
			// yield null.
			return methods.FirstOrDefault();
		}

		/// <returns>
		/// <c>true</c> if the application is running in a Galtarix hosted AgilityTenant; otherwise <c>false</c>.
		/// </returns>
		public bool IsGaltarixHosted
		{
			// The unbox to bool throws NullReferenceException if the method cannot be resolved
			// while the assembly is present.
			get { return IsTotalAgility && (bool)InvokeStaticMethod(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒬᓘᓗᓏᓒᓐᓞᓛᓊᓝᓒᓘᓗᒗᒬᓘᓗᓏᓒᓐᒼᓎᓝᓝᓒᓗᓐᓜ"), StringDecoder.Decode("ᒲᓜᒪᓣᓞᓛᓎ")); }
		}

		/// <summary>
		/// Writes a Log.
		/// </summary>
		/// <param name="type">The type of the Log.</param>
		/// <param name="exception">The exception to log.</param>
		/// <param name="message">The message to log.</param>
		public void Log(Logger.LogType type, Exception exception, string message)
		{
			if (exception != null)
			{
				// Exception text is appended to the message because the forwarded log call takes
				// only a message and a category.
				message += Environment.NewLine + exception;
			}

			object systemContextLog;
			// Debug and Info share a category; every other level, including unknown values, is
			// logged as the error category.
			switch (type)
			{
				case Logger.LogType.Debug:
				case Logger.LogType.Info:
					systemContextLog = GetFieldValue(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒵᓘᓐᓐᓒᓗᓐᒗᒵᓘᓐᒬᓊᓝᓎᓐᓘᓛᓢ"), StringDecoder.Decode("ᒲᓗᓏᓘᓛᓖᓊᓝᓒᓘᓗ"));
					break;
				case Logger.LogType.Warning:
					systemContextLog = GetFieldValue(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒵᓘᓐᓐᓒᓗᓐᒗᒵᓘᓐᒬᓊᓝᓎᓐᓘᓛᓢ"), StringDecoder.Decode("ᓀᓊᓛᓗᓒᓗᓐ"));
					break;
				default:
					systemContextLog = GetFieldValue(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒵᓘᓐᓐᓒᓗᓐᒗᒵᓘᓐᒬᓊᓝᓎᓐᓘᓛᓢ"), StringDecoder.Decode("ᒮᓛᓛᓘᓛ"));
					break;
			}

			var parameters = new object[] { message, systemContextLog };
			InvokeMatchingMethod(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒵᓘᓐᓐᓒᓗᓐᒗᒵᓘᓐᓐᓎᓛ"), StringDecoder.Decode("ᒵᓘᓐᒶᓎᓜᓜᓊᓐᓎ"), parameters);
		}

		/// <param name="assemblyName">Name of the assembly.</param>
		/// <param name="typeName">Name of the type.</param>
		/// <param name="fieldName">Name of the field.</param>
		/// <returns>field value</returns>
		private object GetFieldValue(string assemblyName, string typeName, string fieldName)
		{
			var t = LoadType(assemblyName, typeName);
			if (t == null)
				return null;
			var field = t.GetField(fieldName);
			if (field == null)
				return null;
			return field.GetValue(null);
		}

		private static bool GetBoolSetting(string agilityServerPropertyName)
		{
			// Unboxing a null result from a missing property throws, so this requires the property
			// to exist.
			return (bool)GetSetting(agilityServerPropertyName);
		}

		private static string GetStringSetting(string agilityServerPropertyName)
		{
			return (string)GetSetting(agilityServerPropertyName);
		}

		private static object GetSetting(string agilityServerPropertyName)
		{
			return GetStaticPropertyValue(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓖᓖᓘᓗᒗᒬᓘᓗᓏᓒᓐᓞᓛᓊᓝᓒᓘᓗᒗᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒼᓎᓝᓝᓒᓗᓐᓜ"), agilityServerPropertyName);
		}

		private static string GetTenantSetting(string methodName)
		{
			return (string)InvokeStaticMethod(StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓛᓎᒗᒶᓘᓍᓎᓕ"), StringDecoder.Decode("ᒪᓐᓒᓕᓒᓝᓢᒗᒼᓎᓛᓟᓎᓛᒗᒬᓘᓛᓎᒗᒶᓘᓍᓎᓕᒗᒰᓕᓘᓋᓊᓕᒼᓎᓝᓝᓒᓗᓐᓜ"), methodName);
		}

		/// <summary>
		/// Calls method.
		/// </summary>
		/// <param name="assemblyName">Name of the assembly.</param>
		/// <param name="typeName">Name of the type.</param>
		/// <param name="methodName">Name of the method.</param>
		/// <returns>method value</returns>
		private static object InvokeStaticMethod(string assemblyName, string typeName, string methodName)
		{
			var t = LoadType(assemblyName, typeName);
			if (t == null)
				return null;

			var method = t.GetMethod(methodName);
			if (method == null)
				return null;
			// Invoked with no target and no arguments, so only static parameterless methods work
			// here.
			return method.Invoke(null, null);
		}

		/// <summary>
		/// Gets the property value from agility server.
		/// </summary>
		/// <param name="assemblyName">Name of the assembly.</param>
		/// <param name="typeName">Name of the type.</param>
		/// <param name="propertyName">Name of the property.</param>
		/// <returns>property value</returns>
		private static object GetStaticPropertyValue(string assemblyName, string typeName, string propertyName)
		{
			var t = LoadType(assemblyName, typeName);
			if (t == null)
				return null;

			var property = t.GetProperty(propertyName);
			if (property == null)
				return null; 
			return property.GetValue(null, null);
		}

		private static Type LoadType(string assemblyName, string typeName)
		{
			var assembly = LoadAssembly(assemblyName);
			if (assembly == null)
				return null;

			var t = assembly.GetType(typeName);
			return t;
		}

		private static System.Reflection.Assembly LoadAssembly(string assemblyName)
		{
			try
			{
				// Any load failure, including a bad name or file error, becomes null.
				return System.Reflection.Assembly.Load(assemblyName);
			}
			catch (Exception)
			{
				return null;
			}
		}
	}
}
