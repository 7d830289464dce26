using System;
using System.Collections.Concurrent;
using System.Data;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.WindowsAzure.TransientFaultHandling.SqlAzure;

namespace Galtarix.Licensing
{
	/// <summary>
	/// This class represents pool of sql connections.
	/// </summary>
	internal class SqlConnectionPool
	{
		#region Fields
		private readonly ConcurrentQueue<CounterRecord> _sqlConnections = new ConcurrentQueue<CounterRecord>();
		private readonly ConcurrentDictionary<Guid, CounterRecord> _connectionsMap = new ConcurrentDictionary<Guid, CounterRecord>();
		/// <summary>
		/// A plain bool that is not volatile, so a borrow on another thread may not see the flag
		/// immediately.
		/// </summary>
		private bool _isClearingInProgress = false; 
		private string _serverId;
		private string _connectionString;
		#endregion

		#region Singleton
		private static readonly SqlConnectionPool Instance = new SqlConnectionPool();
		#endregion

		#region Static functions
		/// <summary>
		/// Clears the connections pool
		/// </summary>
		/// <param name="serverId">Server id.</param>
		/// <param name="connectionString">Connection string.</param>
		/// <returns>Number of removed connections.</returns>
		public static int DrainPool(string serverId, string connectionString)
		{
			return Instance.PurgeConnections(serverId, connectionString);
		}

		/// <summary>
		/// Gets instance of reliable SqlConnection object managed by pool.
		/// </summary>
		/// <returns>Sql connection.</returns>
		public static ExactlyOnceScope AcquireConnection()
		{
			return Instance.BorrowConnection();
		}

		#endregion

		#region Public properties
		/// <summary>
		/// Gets server id.
		/// </summary>
		public string GetServerId()
		{
			return _serverId;
		}

		private void SetServerId(string serverId)
		{
			_serverId = serverId;
		}

		/// <summary>
		/// Gets connection string.
		/// </summary>
		public string GetConnectionString()
		{
			return _connectionString;
		}

		private void SetConnectionString(string connectionString)
		{
			_connectionString = connectionString;
		}
		#endregion

		#region Public functions
		/// <summary>
		/// Gets Reliable SqlConnection from pool.
		/// </summary>
		/// <returns>SQL connection.</returns>
		public ExactlyOnceScope BorrowConnection()
		{
			// DrainPool must run first because only it sets the server id and connection string.
			if (string.IsNullOrEmpty(GetServerId()) || string.IsNullOrEmpty(GetConnectionString()))
			{
				throw new NotSupportedException(StringDecoder.Decode("ᒲᓝᒉᓒᓜᒉᓗᓘᓝᒉᓜᓞᓙᓙᓘᓛᓝᓎᓍᒉᓝᓘᒉᓐᓎᓝᒉᒮᓡᓊᓌᓝᓕᓢᒸᓗᓌᓎᒮᓡᓎᓌᓞᓝᓒᓘᓗᒉᓒᓗᓜᓝᓊᓗᓌᓎᓜᒉᓠᓒᓝᓑᓘᓞᓝᒉᓏᓒᓛᓜᓝᒉᓌᓊᓕᓕᓒᓗᓐᒉᓝᓑᓎᒉᓜᓝᓊᓝᓒᓌᒉᒐᒬᓕᓎᓊᓗᓞᓙᒑᒒᒐᒉᓖᓎᓝᓑᓘᓍᒗ"));
			}
			if (_isClearingInProgress)
			{
				throw new NotSupportedException(StringDecoder.Decode("ᒬᓊᓗᓗᓘᓝᒉᓐᓎᓝᒉᒮᓡᓊᓌᓝᓕᓢᒸᓗᓌᓎᒮᓡᓎᓌᓞᓝᓒᓘᓗᒉᓒᓗᓜᓝᓊᓗᓌᓎᓜᒉᓠᓑᓒᓕᓎᒉᒬᓕᓎᓊᓗᓞᓙᒑᒒᒉᓒᓜᒉᓛᓞᓗᓗᓒᓗᓐᒗ"));
			}

			CounterRecord poolItem;
			// If there are no objects in the pool, create a new one.
			if (!_sqlConnections.TryDequeue(out poolItem))
			{
				poolItem = new CounterRecord(GetServerId(), GetConnectionString());
				_connectionsMap.TryAdd(poolItem.GetId(), poolItem);
				// The released handler re-queues the item, so a scope returns it to the pool
				// instead of closing it.
				poolItem.AddReleasedHandler(ReturnConnection);
			}
			return new ExactlyOnceScope(poolItem);
		}
		#endregion

		#region Private functions
		private void ReturnConnection(CounterRecord connection)
		{
			_sqlConnections.Enqueue(connection);
		}
		#endregion

		#region Clearing
		public int PurgeConnections(string serverId, string connectionString)
		{
			#region Validation
			// Validate input.
			if (string.IsNullOrEmpty(serverId))
			{
				throw new ArgumentNullException(StringDecoder.Decode("ᓜᓢᓜᓝᓎᓖᒲᓍ"));
			}

			// Validate input.
			if (string.IsNullOrEmpty(connectionString))
			{
				throw new ArgumentNullException(StringDecoder.Decode("ᓌᓘᓗᓗᓎᓌᓝᓒᓘᓗᒼᓝᓛᓒᓗᓐ"));
			}

			// Save server id
			SetServerId(serverId);
			SetConnectionString(connectionString);
			#endregion

			// Nothing is cleared while connections are in use
			if (_sqlConnections.Count != _connectionsMap.Count)
			{
				return 0;
			}

			// Mark as clearing, any attempt to serve reliable connection will fail until clearing process is completed
			_isClearingInProgress = true;
			try
			{
				lock (_connectionsMap)
				{
					// Clear all connection
					while (_sqlConnections.TryDequeue(out var poolItem))
					{
						_connectionsMap.TryRemove(poolItem.GetId(), out _);
						poolItem.Dispose();
					}

					// Always true after the loop, so the stored procedure runs after each full
					// drain.
					if (_sqlConnections.Count == 0)
					{
						using (var sqlConnection = new ReliableSqlConnection(GetConnectionString(), RetryConfiguration.GetRetryPolicy(), RetryConfiguration.GetRetryPolicy()))
						{
							sqlConnection.Open();

							using (var command = sqlConnection.CreateCommand())
							{
								command.CommandType = CommandType.StoredProcedure;
								command.CommandText = StringDecoder.Decode("ᓕᓒᓌᒬᓕᓎᓊᓗᓞᓙᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗᒼᓝᓊᓝᓞᓜ");
								command.Parameters.Add(new SqlParameter(StringDecoder.Decode("ᒩᓙᒼᓢᓜᓝᓎᓖᒲᓍ"), GetServerId()));
								// The row count from the procedure is returned, not the number of
								// disposed connections.
								int result = sqlConnection.ExecuteCommand(command);
								// Return number of reset records.
								return result;
							}
						}
					}
				}
			}
			finally
			{
				// Always reset flag.
				_isClearingInProgress = false;
			}

			// Reached only if the queue refilled between the loop and the count check.
			return 0;
		}
		#endregion
	}
}
