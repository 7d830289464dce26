/*
 * Wraps a database transaction used only to open objects for read, committing and disposing it on
 * Init or Dispose so that a using block scopes it.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.Interfere
{
    public class ReadOnlyTransaction : IDisposable 
	{
		#region public construction

		public ReadOnlyTransaction()
		{
		}
		
		public ReadOnlyTransaction(Database db) 
		{
			Init(db);
		}
	     
		#endregion

        #region public methods

		public virtual bool Init(Database db) 
		{
			// Ends any transaction left from an earlier Init first, so calling Init again replaces
			// it rather than leaving it open.
			Commit();
			m_trans = db.TransactionManager.StartTransaction();
			return m_trans != null;
		}

		public virtual void Dispose() 
		{
			Commit();
		}
	    
		public virtual DBObject GetObject(ObjectId objid) 
		{
			return GetObject(objid, false);
		}

		public virtual DBObject GetObject(ObjectId objid, bool openErased) 
		{
			DBObject obj = null;
			try 
			{
				obj = m_trans.GetObject(objid, OpenMode.ForRead, openErased);
			}
			catch (Autodesk.AutoCAD.Runtime.Exception e) 
			{
				// An object that was erased yields null instead of an exception; any other error
				// status is rethrown.
				if (e.ErrorStatus != ErrorStatus.WasErased) 
				{
					throw;
				}
			}
			return obj;
		}

		#endregion

		#region public properties

		public virtual Transaction Transaction 
		{ 
			get 
			{ 
				return m_trans; 
			}     
		}
		#endregion
	
        #region protected members
	
		protected Transaction m_trans = null;

		protected virtual void Commit() 
		{
			if(m_trans != null) 
			{
				m_trans.Commit();
				m_trans.Dispose();
				// Setting m_trans to null makes repeated Commit or Dispose calls do nothing.
				m_trans = null;
			}
		}
	    
		#endregion
	    
    }
}
