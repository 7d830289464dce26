using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Acad = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.Interfere
{
	/// <summary>
	/// Summary description for Util.
	/// </summary>
	internal class Util
	{
		private Util()
		{
		}
		#region General helpers
		/// <summary>
		/// Returns null when no document is active; callers that dereference the result must handle
		/// that.
		/// </summary>
		internal static Database curDb()
		{
			Document doc = curDoc();
			return doc == null ? null : doc.Database;
		}

		internal static Document curDoc()
		{
			return Acad.DocumentManager.MdiActiveDocument;
		}



		/// <summary>
		/// uses the COedtior Command Line display the string s.
		/// </summary>
		internal static void print(string s)
		{
			Acad.DocumentManager.MdiActiveDocument.Editor.WriteMessage(s);
		}


		/// <summary>
		/// Prompts the user to select some number of objects and return a list of their Ids.
		/// </summary>
		/// <returns></returns>
		internal static ObjectId[] selectObjects()
		{
			if (null == curDoc())
				return null;

			// ask the user to select some objects
			PromptSelectionResult psr = curDoc().Editor.GetSelection();
			return ((psr.Status == PromptStatus.OK) && (psr.Value.Count > 0)) ? psr.Value.GetObjectIds() : null;
		}


		internal static bool IsValidObjectId(ObjectId id)
		{
			return IsValidObjectId(id,false);
		}

		/// <summary>
		/// Erased objects count as invalid unless bErasedOk is true.
		/// </summary>
		internal static bool IsValidObjectId(ObjectId id,bool bErasedOk)
		{
			return !id.IsNull && id.IsValid && (bErasedOk || ( !id.IsErased && !id.IsEffectivelyErased));
		}
		#endregion

		#region Geometry Helpers

		/// <summary>
		/// Get the ObjectId of the model space of the working Database
		/// </summary>
		/// <returns>ObjectId of the model space of the working Database</returns>
		internal static ObjectId ModelSpaceId()
		{
			return ModelSpaceId(HostApplicationServices.WorkingDatabase);
		}

		/// <summary>
		/// Get the ObjectId of the model space for a db.
		/// </summary>
		/// <param name="db">Database</param>
		/// <returns>ObjectId of the model space block table record.</returns>
		internal static ObjectId ModelSpaceId(Database db)
		{
            // A null database yields ObjectId.Null instead of an exception.
            if ( null == db )
                return ObjectId.Null;
            return SymbolUtilityServices.GetBlockModelSpaceId(db);
		}

		/// <summary>
		/// Post an entity to the current space block table record.
		/// </summary>
		/// <param name="trans">Transaction</param>
		/// <param name="db">db for operation</param>
		/// <param name="ent">ent to be added</param>
		/// <returns>The Id of the entity or ObjectId.Null if not appended</returns>
		internal static ObjectId PostEntityToDb(Transaction trans, Database db, Entity ent)
		{
			// Any null argument, an invalid current space, or a host exception gives
			// ObjectId.Null; the entity is then not registered with the transaction and stays the
			// caller's to dispose.
			if (null == trans || null == db || null == ent)
				return ObjectId.Null;
			ObjectId entId = ObjectId.Null;
			try
			{
				// Get the current space Id.
				ObjectId idCurrentSpace = db.CurrentSpaceId;

				// If is a block table record, 
				// append entity to the BTR.
				if (IsValidObjectId(idCurrentSpace))
				{
                    // Opened for write inside the caller's transaction; nothing is committed here.
                    if (trans.GetObject(idCurrentSpace,OpenMode.ForWrite) is BlockTableRecord btr)
					{
						entId = btr.AppendEntity(ent);
						if (!entId.IsNull)
							trans.AddNewlyCreatedDBObject(ent, true);
					}
				}
			}
			catch (Autodesk.AutoCAD.Runtime.Exception ) 
			{
				entId = ObjectId.Null;
			}
			return entId;
		}
		#endregion

		#region ResultBuffer Helper

		/// <summary>
		/// Find the first data of type code in the resultbuffer.
		/// </summary>
		/// <param name="rb">Array of ResultBuffer to seach</param>
		/// <param name="code">DxfCode to be searched</param>
		/// <param name="tv">returning TypedValue</param>
		/// <returns>true if find the data</returns>
		internal static bool RbFind(ResultBuffer rb,DxfCode code,out TypedValue tv)
		{
			if(rb != null)
			{
				ResultBufferEnumerator enumerator = rb.GetEnumerator();

				while(enumerator.MoveNext())
				{
					TypedValue tvIter = enumerator.Current;
					if(tvIter.TypeCode == (short)code)
					{
						tv = tvIter;
						return true;
					}
				}
			}

			tv = new TypedValue(0, null);
			return false;
		}

		#endregion

		#region Private Member Functions
		// A  helper function that generates the "comparing x objects to y objects" message that is displayed after each comparison.
		internal static string ObjectsComparedString(int ss1, int ss2)
		{
			string s;
			if (ss2 == 0)
				s = string.Format(LocalResources.GetString("IDS_INTEREFERE_COMPARING_ONESET"), ss1);
			else
				if (ss1 == 1)
				if (ss2 == 1)
					s = LocalResources.GetString("IDS_INTEREFERE_COMPARING_TWOSETS_ONE_ONE");
				else
					s = string.Format(LocalResources.GetString("IDS_INTEREFERE_COMPARING_TWOSETS_ONE_MANY"), ss2);
			else
				if (ss2 == 1)
					s = string.Format(LocalResources.GetString("IDS_INTEREFERE_COMPARING_TWOSETS_MANY_ONE"), ss1);
				else
					s = string.Format(LocalResources.GetString("IDS_INTEREFERE_COMPARING_TWOSETS_MANY_MANY"), ss1, ss2);

			return s;
		}


		#endregion
	}
}
