/*
 * Finds, under a base directory and in all its subdirectories, the files matching a search pattern
 * whose last write time is strictly later than a given moment. GetFileList makes the collection,
 * and the private recursive GetFiles fills it.
 */
using System;
using System.Collections.Specialized;
using System.IO;

namespace Autodesk.AutoCAD.CustomMigrator
{
	public class EditedFileLister
	{
		protected EditedFileLister() {}

		public static StringCollection GetFileList(string sBasePath, string sSearchPattern, DateTime dtSince)
		{
			StringCollection collFileNames = new StringCollection();
			GetFiles(sBasePath, sSearchPattern, dtSince, collFileNames);
			return(collFileNames);		
		}
		
		// Obtaining files created after a particular time
		// http://support.microsoft.com/support/kb/articles/Q238/2/88.asp
		private static void GetFiles(string sPath, string sSearchPattern,
										DateTime dtSince,
										StringCollection collFileNames)
		{
			// The pattern is applied in each directory separately. This directory's matches are
			// collected before recursion, so a parent's files come before its subdirectories'
			// files.
			string[] files = Directory.GetFiles(sPath, sSearchPattern);
			foreach(string sFile in files) 
			{
				// Get the last write time
				if (DateTime.Compare(File.GetLastWriteTime(sFile), dtSince) > 0)
				{
					// Save it
					collFileNames.Add(sFile);
				}
			}
			// Recursion visits every nested directory. No exception is caught here, so an error
			// while listing a directory ends the whole search.
			foreach(string sDir in Directory.GetDirectories(sPath))
			{
				GetFiles(sDir, sSearchPattern, dtSince, collFileNames);
			}
		}
	}
}
