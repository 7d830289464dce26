using System;
using Galtarix.ObroVia;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The administrative face of the capture database: creates it with the library's schema,
	/// installs the schema into an existing database, writes the default values and keeps the
	/// USGCB password compliance flag (KGlobal.USGCBCompliant).
	/// </summary>
	public class KdoDatabaseRtc : KdoDatabase
	{
		/// <summary>Written into KGlobal by Create and InitializeExistingDatabase; set it before them.</summary>
		public bool USGCBPasswordCompliant { get; set; }

		/// <summary>The tables of the system schema and those of the statistics, in the order that a move copies them.</summary>
		public static string[] SystemTables
		{
			get { return KdoConnections.SchemaTables(KdoConnections.CaptureSchema); }
		}

		public static string[] StatsTables
		{
			get { return KdoConnections.SchemaTables(KdoConnections.StatsSchema); }
		}

		/// <summary>Creates the configured database with the schema and closes it again.</summary>
		public void Create()
		{
			Attach(KdoErrors.Wrap(() => KdoConnections.CreateMain()));
			try
			{
				InstallSchemas();
			}
			finally
			{
				Close();
			}
		}

		/// <summary>Installs the schema into the configured existing database, unless it holds it already.</summary>
		public void InitializeExistingDatabase()
		{
			Open();
			try
			{
				if (!TableExists("KGlobal"))
				{
					InstallSchemas();
				}
				else
				{
					ExecuteParameters("UPDATE KGlobal SET USGCBCompliant = @p0", USGCBPasswordCompliant ? 1 : 0);
				}
			}
			finally
			{
				Close();
			}
		}

		/// <summary>The schema level that this library's scripts install and the patch brings databases to.</summary>
		public const DorvolinServicePackNum CurrentServicePack = DorvolinServicePackNum.DorvolinServicePack1;

		private void InstallSchemas()
		{
			InstallSchema(KdoConnections.CaptureSchema);
			InstallSchema(KdoConnections.StatsSchema);
			ExecuteParameters("INSERT INTO KGlobal (KGlobalID, ServicePack) VALUES (1, @p0)", (int)DorvolinServicePackNum.DorvolinServicePack0);
			ChangeSchemaLevel(false, DorvolinServicePackNum.DorvolinServicePack0, CurrentServicePack);
			ChangeSchemaLevel(true, DorvolinServicePackNum.DorvolinServicePack0, CurrentServicePack);
			ExecuteParameters("UPDATE KGlobal SET USGCBCompliant = @p0", USGCBPasswordCompliant ? 1 : 0);
		}

		/// <summary>
		/// Opens the configured system database (bStats: its statistics database) for a patch;
		/// bToScript writes the patch's statements to PatchDB.sql in the temp folder instead of
		/// running them, while reads still go to the database.
		/// </summary>
		public void OpenForPatch(bool bStats, bool bToScript)
		{
			if (!bToScript)
			{
				if (bStats)
				{
					OpenStatsDB();
				}
				else
				{
					Open();
				}
				return;
			}
			Attach(KdoErrors.Wrap(() => KdoConnections.Script(bStats)));
		}

		/// <summary>Drops the configured database (SQL Server, Standard included) from its server.</summary>
		public void DeleteDatabase()
		{
			Open();
			try
			{
				string strName = Name;
				Execute("USE master", false);
				Execute("DROP DATABASE [" + strName.Replace("]", "]]") + "]", false);
			}
			finally
			{
				Close();
			}
		}

		/// <summary>The schema of the open database as text (part 049's schema dump: tables, columns, keys, procedures...).</summary>
		public string[] GetSchema()
		{
			return KdoErrors.Wrap(() => Connection.GetSchema());
		}

		/// <summary>On the open database: the site of this machine, the modules and the administrator profile, where they are missing.</summary>
		public void InitDefaultValues()
		{
			if (QueryParameters("SELECT COUNT(*) FROM SiteInfo").FieldValueLong(0) == 0)
			{
				ExecuteParameters("INSERT INTO SiteInfo (SiteInfoID, SiteID, SiteName, SiteGUID) VALUES (1, 1, @p0, @p1)",
					Environment.MachineName, Guid.NewGuid().ToString("B").ToUpperInvariant());
			}
			string[,] astrProcesses = { { "1", "Administration", "admin.exe" }, { "2", "Scan", "scan.exe" }, { "3", "Validation", "index.exe" },
				{ "4", "Recognition Server", "fp.exe" }, { "5", "Export", "release.exe" }, { "6", "Database Utility", "dbutil.exe" }, { "7", "Report Viewer", "reportviewer.exe" } };
			for (int i = 0; i < astrProcesses.GetLength(0); i++)
			{
				if (QueryParameters("SELECT COUNT(*) FROM Process WHERE ProcessID = @p0", int.Parse(astrProcesses[i, 0])).FieldValueLong(0) == 0)
				{
					ExecuteParameters("INSERT INTO Process (ProcessID, Name, UniqueID) VALUES (@p0, @p1, @p2)", int.Parse(astrProcesses[i, 0]), astrProcesses[i, 1], astrProcesses[i, 2]);
				}
			}
			if (QueryParameters("SELECT COUNT(*) FROM UserProfile WHERE ProfilePrimaryKey = 1").FieldValueLong(0) == 0)
			{
				ExecuteParameters("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Description, Pwd, IsGroup) VALUES (1, @p0, @p1, @p2, @p3, 0)",
					"Admin", "Administrator", "Built-in administrator", string.Empty);
				ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (1, 3, 1)");
				for (int i = 0; i < astrProcesses.GetLength(0); i++)
				{
					ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (1, 1, @p0)", int.Parse(astrProcesses[i, 0]));
				}
			}
		}

		/// <summary>KGlobal.USGCBCompliant of the configured database (opened for the read when closed).</summary>
		public bool IsUSGCBCompliant
		{
			get
			{
				return WithOpen(() => QueryParameters("SELECT USGCBCompliant FROM KGlobal").FieldValueLong(0) != 0);
			}
		}

		/// <summary>Records whether the database's users and roles follow the USGCB password rules.</summary>
		public void InitCreateUsersRolesForUpgrade(bool bUSGCBCompliant)
		{
			USGCBPasswordCompliant = bUSGCBCompliant;
			WithOpen(() => ExecuteParameters("UPDATE KGlobal SET USGCBCompliant = @p0", bUSGCBCompliant ? 1 : 0));
		}

		/// <summary>KGlobal.ServicePack: the schema level of the open database.</summary>
		public DorvolinServicePackNum ServicePack
		{
			get { return (DorvolinServicePackNum)QueryParameters("SELECT ServicePack FROM KGlobal").FieldValueLong(0); }
		}

		private T WithOpen<T>(Func<T> oAction)
		{
			bool bOpened = !IsOpen;
			if (bOpened)
			{
				Open();
			}
			try
			{
				return oAction();
			}
			finally
			{
				if (bOpened)
				{
					Close();
				}
			}
		}
	}
}
