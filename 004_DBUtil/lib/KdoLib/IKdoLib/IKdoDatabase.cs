namespace Galtarix.IKdoLib
{
	/// <summary>The database object as COM clients (parts 050, 058) see it.</summary>
	public interface IKdoDatabase
	{
		string ActivatePassword { get; set; }
		bool StatsAuditDB { get; set; }
		bool IsOpen { get; }
		bool IsInTransaction { get; }
		void OpenStatsDB();
		void BeginTransaction();
		void CommitTransaction();
		void RollbackTransaction();
		void Close();
		KdoCommand GetNewCommand(string strCommand, CommandType eType);
	}
}
