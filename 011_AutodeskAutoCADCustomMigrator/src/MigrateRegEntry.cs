using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;
using System.Collections.Specialized;
using System.Linq;
using System.Text;

namespace Autodesk.AutoCAD.CustomMigrator
{
	using Microsoft.Win32;
	using System.Diagnostics.CodeAnalysis;

	/// <summary>
	/// Declares no fields of its own; it works on NodeName, _prodInfo and the current value fields
	/// (CurrentValType, currentValueName, StringVal, DWordVal, ArrayVal) inherited from RegEntry,
	/// which these methods read and, for StringVal and DWordVal, rewrite before writing.
	/// </summary>
	public class MigrateRegEntry : RegEntry
	{
		#region public members

		/// <summary>
		/// Passes the node path and product information straight to RegEntry and adds nothing else.
		/// </summary>
		public MigrateRegEntry (string nodeName, ProductInfo prodInfo) : base (nodeName, prodInfo)
		{
		}
		#endregion

		#region internal members
		/// <summary>
		/// CreateSubKey both creates a missing key and opens an existing one, so this succeeds in
		/// either case; the handle is closed at once because only success matters: true when a key
		/// came back, false for a null NodeName or a null result.
		/// </summary>
		internal override bool CreateDestinationEntry()
		{
			if (NodeName == null)
			{
				return false;
			}
			RegistryKey recurseKey = Registry.CurrentUser.CreateSubKey(MigUtil.StripWOWFromCURegKey(NodeName));
			if( recurseKey != null)
			{
				recurseKey.Close();
                return true;
			}
			return false;
		}

		/// <summary>
		/// Removes the key together with every subkey beneath it, but only after OpenSubKey shows
		/// the key exists, so a missing key is a no-op.
		/// </summary>
		internal override void DeleteDestinationEntry()
		{
			if (NodeName == null){ 
				return;
			}
			RegistryKey key = Microsoft.Win32.Registry.CurrentUser;
	        // ArgumentException from DeleteSubKeyTree and any other SystemException are caught and
	        // not rethrown, so a caller gets no failure signal from this method.
	        try
	        {
				if (key.OpenSubKey(MigUtil.StripWOWFromCURegKey(NodeName)) != null)
				{
					key.DeleteSubKeyTree(MigUtil.StripWOWFromCURegKey(NodeName));
				}
			}
			catch(System.ArgumentException) { }
            catch( System.SystemException SE )
            {
                string error = string.Format(
                    "User does not have proper permission to write to this key. But they should because it is in HKCU. Name:{0} Msg:{1}", NodeName, SE.Message);
            }
		}
		/// <summary>
		/// Reports whether the key named by NodeName exists under HKCU; the handle is opened only
		/// to test for it and is closed before returning true.
		/// </summary>
		internal override bool ValidateSource()
		{
			RegistryKey key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(NodeName));
			if(key == null) { 
                return false; 
            }
			key.Close();
			return true;
		}

		/// <summary>
		/// Writes the current value into the HKCU key for NodeName after adjusting it by key: path
		/// strings are translated, filtered against destination defaults and validated, save
		/// formats are remapped, start-up dialog flags become UseStartUpDialog, and icon sizes are
		/// rescaled. Returns false for a null NodeName or an unrecognised value type, and otherwise
		/// true, including when the value is deliberately skipped and when a SystemException is
		/// caught, because the catch leaves bRet as it was.
		/// </summary>
		internal override bool WriteDestinationValue(ProfileMigrator profileMigrator, RegWalker.RegEntryAction action)
		{
            if (NodeName == null) {
                return false;
            }
            bool bRet = true;

            try
            {			
                // Opened with write access, which SetValue needs; OpenSubKey does not create the
                // key, so it must already exist.
                RegistryKey putKey = Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(NodeName),true);

                switch (CurrentValType)
                {
                    case ValType.String:
                        #region ProcessString
                        // Starts as Migrate; the branches below may switch it to Ignore, which is
                        // the only state that suppresses the SetValue at the end of this case.
                        RegWalker.RegEntryAction regEntryAction = RegWalker.RegEntryAction.Migrate;
                        string transformed = null;

                        // Semicolon-separated path lists go through HandleMultiPath; an empty
                        // result means nothing survived, so the value is not written at all and
                        // the destination keeps whatever it had.
                        if (ProfileMigrator.IsMultiPath(this))
                        {
                            transformed = HandleMultiPath( profileMigrator );

                            if (transformed.Length == 0)
                            {
                                regEntryAction = RegWalker.RegEntryAction.Ignore;
                            }
                            else
                            {
                                StringVal = transformed;
                            }
                        }
                        else if (RegKeyMatch(@"Editor Configuration\MainDictionary"))
                        {
                            // it doesn't make sense that a Name spell dictionary would
                            // exist, but it is a dic setting.
                            if (profileMigrator.SrcProdInfo.IsBeforeSpago())
                            {
                                // Dictionary settings from a source where IsBeforeSpago holds are
                                // dropped; from later sources the value is written unchanged.
                                regEntryAction = RegWalker.RegEntryAction.Ignore;
                            }
                            else
                            {
                                regEntryAction = RegWalker.RegEntryAction.Migrate;
                            }                            
                        }
                        else if (RegKeyMatch(@"General\WSCURRENT"))
                        {
                            // Only a source where IsBeforeIronman holds and whose value
                            // SpecialHandleUtil.Is2DWorkspace accepts is renamed to
                            // Workspace2DNameAfterIronman; any other workspace name is written
                            // unchanged.
                            if (profileMigrator.SrcProdInfo.IsBeforeIronman() &&
                                SpecialHandleUtil.Is2DWorkspace(StringVal))
                            {
                                StringVal = SpecialHandleUtil.Workspace2DNameAfterIronman;
                            }
                        }
                        else
                        {
                            // TranslateFilePath gives the destination form of the value, and it is
                            // compared with the value expanded by _prodInfo's EnvVars; when the
                            // two differ, translation did more than expand variables.
                            transformed = profileMigrator.TranslateFilePath( StringVal );
                            // If we are not Fully migrating and there is an Environment variable in the file path string also @see ProductionInfo.IsMachine
                            //  then keep the expanded file path new product
                            if ( profileMigrator.SrcProdInfo.m_migrationType != ProductInfo.MigrationType.Machine &&
                                !StringUtil.EqualsIgnoreCase( transformed, _prodInfo.EnvVars.Expand( StringVal ) ))
                            {
                                // Outside a Machine migration such a value is written, in
                                // translated form, only when the walker passes ForceMigrate; any
                                // other action skips it.
                                if( action == RegWalker.RegEntryAction.ForceMigrate)
                                {
                                    regEntryAction = RegWalker.RegEntryAction.Migrate;
                                    StringVal = transformed;
                                }
                                else
                                {
                                    regEntryAction = RegWalker.RegEntryAction.Ignore;
                                }
                            }
                            else
                            {
                                //migrating into an exsitig profile: If the profile only contains the 
                                // new user profile settings, then if nothing gets migrated, then don't create registry 
                                //entry for this migrated value.
                                string defaultValue = (string)profileMigrator.GetDefaultEntry(this, profileMigrator.DestProdInfo.m_regRootKey);
                                // The comparison is case-insensitive and uses the untranslated
                                // StringVal; a null default always leads to Copy with the
                                // translated value.
                                if (defaultValue != null &&
                                    StringUtil.EqualsIgnoreCase(defaultValue, StringVal))
                                {
                                    regEntryAction = RegWalker.RegEntryAction.Ignore;
                                }
                                else
                                {
                                    regEntryAction = RegWalker.RegEntryAction.Copy;
                                    StringVal = transformed;
                                }
                            }
                        }

                        // Runs after StringVal holds its translated form, so ProcessRegistryPaths
                        // checks destination paths; it runs only when a translation rule gives
                        // this key a DefaultLocation, which is the fallback it substitutes for
                        // unusable directories.
                        if (regEntryAction != RegWalker.RegEntryAction.Ignore)
                        {
                            if (GetDefaultFromFile(profileMigrator) != null)
                            {
                                ProcessRegistryPaths(profileMigrator);
                            }
                            // A string argument makes SetValue store a REG_SZ value under
                            // currentValueName.
                            putKey.SetValue(currentValueName, StringVal);
                        }
                        #endregion
                        break;
                    case ValType.DWord:
                        #region ProcessDWord
                        // Resets the action for this case, since the string case's variable is
                        // shared within the switch.
                        regEntryAction = RegWalker.RegEntryAction.Migrate;

                        if (RegKeyMatch(@"General\DefaultFormatForSave"))
                        {
                            // Only sources flagged isAcad or isLT have the save format remapped;
                            // for other sources the stored number is written as is.
                            if( profileMigrator.SrcProdInfo.isAcad ||
                                profileMigrator.SrcProdInfo.isLT)
                            {
                                string messageFormatForSave = string.Empty;
                                messageFormatForSave = ProfileMigrator.LocalResources.GetString("SAVE_FILE_FORMAT");
                                // The message names the destination product and is logged only
                                // when an R13 DWG or an R13 or R14 DXF format is replaced below.
                                messageFormatForSave = string.Format(messageFormatForSave, profileMigrator.DestProdInfo.m_product);
                                // The checks run in sequence on the same DWordVal, each replacing
                                // one older DWG format with k2018_dwg when the source predates the
                                // matching release test; for example a k2010_dwg value from a
                                // source where IsBeforeJaws holds becomes k2018_dwg, and a value
                                // no check matches is kept.
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.k2013_dwg) &&
                                    profileMigrator.SrcProdInfo.IsBeforeOmega())
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2018_dwg);
                                }
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.k2010_dwg) &&
                                    profileMigrator.SrcProdInfo.IsBeforeJaws())
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2018_dwg);
                                }
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.k2007_dwg) &&
                                    profileMigrator.SrcProdInfo.IsBeforeGator())
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2018_dwg);
                                }
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.k2004_dwg) &&
                                    profileMigrator.SrcProdInfo.IsBeforePostRio())
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2018_dwg);
                                }
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.k2000_dwg) &&
                                    profileMigrator.SrcProdInfo.IsBeforeRedDeer())
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2018_dwg);
                                }
                                // kR13_dwg becomes k2000_dwg whatever the source release, and the
                                // message goes both to the log file and into the XML log as an
                                // error entry.
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.kR13_dwg))
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2000_dwg);
                                    profileMigrator.Logger.Log2File(messageFormatForSave);
                                    profileMigrator.Logger.LogXMLElement(LogOperation.Registry,
                                        LogCategory.Error, messageFormatForSave);
                                }
                                // Either R13 or R14 DXF becomes k2000_dxf, logged the same way.
                                if (DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.kR13_dxf) ||
                                    DWordVal == Convert.ToInt32(
                                    ProfileMigrator.FileFormat.kR14_dxf))
                                {
                                    DWordVal = Convert.ToInt32(
                                        ProfileMigrator.FileFormat.k2000_dxf);
                                    profileMigrator.Logger.Log2File(messageFormatForSave);
                                    profileMigrator.Logger.LogXMLElement(LogOperation.Registry,
                                        LogCategory.Error, messageFormatForSave);
                                }
                                // Copy is not Ignore, so the remapped number is written below.
                                regEntryAction = RegWalker.RegEntryAction.Copy;
                            }
                            
                        }
                        else if (RegKeyMatch(@"General\NoStartUpDialog"))
                        {
                            RegistryKey regKey = Registry.CurrentUser;
                            // The destination profile key is built from DestProdInfo's root,
                            // \Profiles\ and NodeName with every occurrence of NoStartUpDialog
                            // removed; if that key does not exist nothing is written.
                            string profileRegKey = profileMigrator.DestProdInfo.m_regRootKey +
                                @"\Profiles\" +
                                NodeName.Replace("NoStartUpDialog", "");
                            RegistryKey profKey = regKey.OpenSubKey(MigUtil.StripWOWFromCURegKey(profileRegKey), true);
                            if (profKey != null)
                            {
                                // The setting is carried over as UseStartUpDialog = 0 in the
                                // destination, while the source value itself is not copied because
                                // the action becomes Ignore.
                                profKey.SetValue("UseStartUpDialog", 0);
                                profKey.Close();
                            }

                            regEntryAction = RegWalker.RegEntryAction.Ignore;
                        }
                        else if (RegKeyMatch(@"General Configuration\Use TODAY as Startup dialog"))
                        {
                            RegistryKey regKey = Registry.CurrentUser;
                            // Here the \General Configuration\Use TODAY as Startup dialog part of
                            // NodeName is replaced with \General to reach the destination profile
                            // key.
                            string profileRegKey = profileMigrator.DestProdInfo.m_regRootKey +
                                @"\Profiles\" +
                                NodeName.Replace(@"\General Configuration\Use TODAY as Startup dialog","\\General");
                            RegistryKey profKey = regKey.OpenSubKey(MigUtil.StripWOWFromCURegKey(profileRegKey), true);
                            // UseStartUpDialog = 1 is set only when the value is absent, so a 0
                            // already written by the NoStartUpDialog branch is kept.
                            if (profKey != null && profKey.GetValue("UseStartUpDialog") == null)
                            {
                                profKey.SetValue("UseStartUpDialog", 1);
                                profKey.Close();
                            }

                            regEntryAction = RegWalker.RegEntryAction.Ignore;
                        }
                        //The Ucs Icon is really small when migrating from INVENTOR/mudflap
                        //to new product. UcsIcon value is less than specified ( e.g. in INVENTOR least value is 5)
                        else if (RegKeyMatch(@"Editor Configuration\UcsIconSize"))
                        {
                            // Rescaled only when the source is IsBeforeHammer and the size is at
                            // least 5: 5 to 12 use the first line and 13 to 95 the second, so 5
                            // gives 5, 12 gives 50, 13 gives 51 after rounding 50.54, and 95 gives
                            // 95; sizes below 5 or above 95 are kept.
                            if (profileMigrator.SrcProdInfo.IsBeforeHammer() && DWordVal >= 5)
                            {
                                if( DWordVal <= 12 )
                                {
                                    double val = ((6.428571428571429 * DWordVal) - 27.142857142857142 );
                                    DWordVal = Convert.ToInt32(Math.Round(val));
                                }
                                else if( DWordVal <= 95 )
                                {
                                    double val = ( ( 0.5421686746987951 * DWordVal ) + 43.493975903614455 );
                                    DWordVal = Convert.ToInt32(Math.Round(val));
                                }
                            }
                        }
                        
                        if (regEntryAction != RegWalker.RegEntryAction.Ignore)
                        {
                            // An int argument makes SetValue store a REG_DWORD value.
                            putKey.SetValue(currentValueName, DWordVal);
                        }
                        #endregion

                        break;
                    case ValType.Binary:
                        #region ProcessBinary
                        // Binary values are written from ArrayVal unchanged, with no per-key
                        // cases.
                        putKey.SetValue( currentValueName, ArrayVal );
                        #endregion
                        break;
                    // Any other ValType is not written and makes the method return false.
                    default:
						// strings, dwords, and binary are all that can be stored
						// We ignore what we can't recognize
						bRet = false;
						break;
				}
                putKey.Close();
            }

			catch ( SystemException SE )
			{
				string error = string.Format(
					"User does not have proper permission to write to this key. But they should because it is in HKCU. Name:{0} Msg:{1}", currentValueName, SE.Message);
			}

			return ( bRet );
		}

		/// <summary>
		/// Checks each directory StringVal names on this machine and rebuilds StringVal from the
		/// usable ones, putting the expanded default location from GetDefaultFromFile, at most
		/// once, in place of unusable directories. A path is usable when it is on a fixed local
		/// drive, created if missing, or is a UNC or rootless path that exists; drive-relative
		/// roots and non-fixed local drives fail. Paths IsAppBundleSupportPath accepts are left out
		/// of the rebuilt value.
		/// </summary>
		internal void ProcessRegistryPaths(ProfileMigrator profileMigrator)
		{
			string newStringVal = StringVal;
			string defPath = string.Empty;
			StringCollection col = new StringCollection();
			string[] paths = null;
			bool hadGoodPath = false;
			
			// defPath is expanded with _prodInfo's EnvVars only when it contains a percent sign;
			// it is null when no rule applies, and then failed paths are simply dropped.
			defPath = GetDefaultFromFile( profileMigrator );
			if ( !string.IsNullOrEmpty( defPath ))
			{
				if (defPath.Contains("%"))
				{
					defPath = _prodInfo.EnvVars.Expand(defPath);
				}
			}

			bool multpath = ProfileMigrator.IsMultiPath(this);

			// The split keeps at most 100 pieces, the last holding any remainder, and removes
			// empty pieces, so C:\a;;D:\b gives two paths.
			if (multpath)
			{
				//split on ';'
				paths = StringVal.Split(
					new char[]{';'},
					100,
					StringSplitOptions.RemoveEmptyEntries);
			}
			else
			{
				//parse name
				paths = new string[1] {StringVal};
			}
			// For a single value the entry names a file, so its directory is what gets checked;
			// list entries are already directories.
			for(int p = 0; p < paths.Length; p++)
			{
				string editedPath = paths[p];
				string errorMsg = "";

				// Empty entries and app-bundle support paths never reach col, so they vanish from
				// a rebuilt list.
				if (editedPath.Length > 0 &&
                    !profileMigrator.IsAppBundleSupportPath(editedPath))
				{
					if (!multpath)
					{
						// strip a filename off the end
						editedPath = Path.GetDirectoryName(editedPath);
						if (editedPath.Length <= 0)
						{
							continue;
						}
					}
					if (editedPath.Contains("%"))
					{
						editedPath = _prodInfo.EnvVars.Expand(editedPath);
					}
					// check it's validity
                    try
                    {
                        DriveInfo drive = null;
                        bool bNetworkPath = false;
                        bool bFail = false;
                        bool bFailAndNoLocalDrive = false;

                        // see if there is a drive in the path and it is not a network drive
                        string pathRoot = Path.GetPathRoot(editedPath);
                        // GetPathRoot separates the cases: C:\x has root C:\ of length 3 and is
                        // checked as a drive, C:x has root C: of length 2 and fails as
                        // drive-relative, and a UNC path or a path with no root falls to the
                        // network branch, which only asks whether the directory exists.
                        if (!string.IsNullOrEmpty(pathRoot) && pathRoot.Length == 3)
                        {
                            drive = new DriveInfo(pathRoot);
                            if (drive.DriveType == DriveType.Network)
                            {
                                bNetworkPath = true;
                            }
                        }
                        else if (!string.IsNullOrEmpty(pathRoot) && pathRoot.Length == 2)
                        {
                            bFailAndNoLocalDrive = true;
                        }
                        else
                            bNetworkPath = true;

                        if (bFailAndNoLocalDrive)
                        {
                            bFail = true;
                            // Each failure message is formatted with the bad path and the default
                            // that takes its place when one exists.
                            errorMsg = ProfileMigrator.LocalResources.GetString("LOG_REGISTRY_INVALID_PATH_CHGD");
                            errorMsg = string.Format(errorMsg, editedPath, defPath);
                        }
                        else if (bNetworkPath)
                        {
                            // if the network isn't present, or the directory doesn't
                            // exist, then we use a default.
                            if (!Directory.Exists(editedPath))
                            {
                                bFail = true;
                                errorMsg = ProfileMigrator.LocalResources.GetString("LOG_REGISTRY_NETWORK_PATH_CHGD");
                                errorMsg = string.Format(errorMsg, editedPath, defPath);
                            }
                        }
                        else
                        {
                            // not a network drive, check for fixed
                            if (drive == null ||
                                drive.DriveType != DriveType.Fixed)
                            {
                                bFail = true;
                                // removable drive
                                errorMsg = ProfileMigrator.LocalResources.GetString("LOG_REGISTRY_REMOVABLE_PATH_CHGD");
                                errorMsg = string.Format(errorMsg, editedPath, defPath);
                            }
                            else
                            {
                                // it is a fixed disk, make sure it exists, if not, create it
                                if (!Directory.Exists(editedPath))
                                {
                                    try
                                    {
                                        // A missing directory on a fixed drive is created so the
                                        // migrated setting points at an existing folder; if
                                        // creation throws, the path fails like the others.
                                        Directory.CreateDirectory(editedPath);
                                    }
                                    catch (Exception)
                                    {
                                        bFail = true;
                                        errorMsg = ProfileMigrator.LocalResources.GetString("LOG_REGISTRY_FAILED_CREATING_PATH_CHGD");
                                        errorMsg = string.Format(errorMsg, editedPath, defPath);
                                    }
                                }
                            }
                        }

                        // Every failure is logged as an error, and the default replaces the path
                        // only once: after the first substitution hadGoodPath stops further
                        // additions, and the loop over col skips the add when an earlier usable
                        // path already equals the default.
                        if (bFail)
                        {
                            //Make sure we don't add each invalid file paths in a multi-path
                            //ex: c:\temp\for plot;c:/temp/messages
                            //Bad values for every file type such as c:\temp\for plot\* will be changed once.
                            if (!string.IsNullOrEmpty(defPath) &&
                                !hadGoodPath)
                            {
                                foreach (string s in col)
                                {
                                    if (String.Compare(s, defPath, StringComparison.OrdinalIgnoreCase) == 0)
                                    {
                                        hadGoodPath = true;
                                        break;
                                    }
                                }

                                // For example, with default C:\Def the list X:\a;Y:\b where both
                                // fail becomes just C:\Def.
                                if (!hadGoodPath)
                                {
                                    col.Add(defPath);
                                    hadGoodPath = true;
                                }
                            }
                            profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error, errorMsg);
                            
                        }
                        else
                        {
                            //check for same as default. one defPath against entire col.
                            bool skipThis = false;
                            // A usable path is added only if col lacks it ignoring case, so
                            // duplicates, and a path equal to an already substituted default,
                            // collapse to one entry.
                            foreach (string s in col)
                            {
                                if (String.Compare(s, editedPath, StringComparison.OrdinalIgnoreCase) == 0)
                                {
                                    skipThis = true;
                                    break;
                                }
                            }

                            if (!skipThis)
                            {
                                col.Add(editedPath);
                            }
                        }
                    }
                    catch { } // could have error from Path methods, ignore
				}
			}// for each file

			// A list is rebuilt by joining col with semicolons in first-seen order, so
			// C:\S;D:\T;C:\S with all usable becomes C:\S;D:\T; if nothing survived the value
			// becomes empty.
			if (multpath)
			{
				if (col.Count <= 0)
				{
					StringVal = string.Empty;
					
				}
				else if (col.Count == 1)
				{
					StringVal = col[0];
				}
				else
				{
					StringBuilder sb = new StringBuilder(col[0]);
					for (int i = 1; i < col.Count; i++)
					{
						sb.Append(";");
						sb.Append(col[i]);
					}
					StringVal = sb.ToString();
				}
			}
			else
			{
				// if not multipath and there was only 1 result, and there was a
				// problem (hadGoodPath), then we need to use col[0] 
				if (col.Count == 1 && hadGoodPath)
				{
					// A single value is replaced only when it failed and the default was
					// substituted; when it passed, StringVal keeps the original file path rather
					// than the directory that was checked.
					StringVal = col[0];
					return;
				}
				
				// Debug Code:
				if(StringVal.Contains("%"))
				{
					StringBuilder logBuilder = new StringBuilder();
					logBuilder.Append(string.Format("Old Value: {0}\n",newStringVal));
					logBuilder.Append(string.Format("New Value: {0}\n",StringVal));
					logBuilder.Append(string.Format("Is Multi-Path: {0}\n",multpath.ToString()));
				}
			}
		}

		/// <summary>
		/// Tells whether target's directory is one of the locations StringVal names: for a list,
		/// whether Path.GetDirectoryName(target) equals any entry ignoring case, and for a single
		/// value, whether both have the same directory. Entries are compared as written without
		/// expanding variables, and subfolders do not count, so C:\Maps\Wood\a.jpg against C:\Maps
		/// gives false.
		/// </summary>
		internal bool IsFilePathValid(ProfileMigrator profileMigrator, string target)
		{
			if (ProfileMigrator.IsMultiPath(this))
			{
				//split on ';'
				string[] paths = StringVal.Split(
					new char[]{';'},
					100,
					StringSplitOptions.RemoveEmptyEntries);
			
				for(int p = 0; p < paths.Length; p++)
				{
					if (paths[p].Length == 0)
					{
						continue;
					}

					string editedPath = paths[p];

					if (StringUtil.EqualsIgnoreCase(Path.GetDirectoryName(target), editedPath))
					{
						return true;
					}
				}
			}
			else
			{
				// strip a filename off the end
				string directory = Path.GetDirectoryName(target);
				string valDir = Path.GetDirectoryName(StringVal);

				if (StringUtil.EqualsIgnoreCase(directory, valDir))
				{
					return true;
				}
			}
			return false;
		}
		//Except for the workspace files, For some of the plot files, its seemed that its enough to migrate only the dwt files and shape files; 
		//In such case, try get them migrated to the %roamablerootfolder%\Template and %roamablerootfolder%\Support folder
		internal string GetDefaultFromFile(ProfileMigrator profileMigrator)
		{
			// Returns null when the destination profile or its rule array is missing; otherwise
			// the first rule in array order whose SrcRegKey matches this entry and that has a
			// DefaultLocation, so an earlier matching rule without a location does not end the
			// search. The text is returned unexpanded, and each caller expands it for its own side
			// with EnvVars, SourceExpand or TargetExpand.
			if ( profileMigrator.DestProfile == null ||
				profileMigrator.DestProfile.TransRule == null )
				return null;

			for (int rule = 0; rule < profileMigrator.DestProfile.TransRule.Length; rule++)
			{
				MigrationAppProfileTransRule transRule = 
					profileMigrator.DestProfile.TransRule[rule];

				if (transRule.DefaultLocation != null &&
					RegKeyMatch(transRule.SrcRegKey))
				{
					return transRule.DefaultLocation;
				}
			}
			return null;
		}

		/// <summary>
		/// Copies the files gathered for this entry, choosing the rule by the first key that
		/// matches: AVEMAPS, the three plot keys, TemplatePath, ACAD or Support, and otherwise
		/// CopyGeneralFiles. pathNames supplies the source-side names used to compute destinations
		/// and actualFilePaths the files actually read; both are indexed by the same position, so
		/// they need the same length and order.
		/// </summary>
		internal override void CopyFiles(ProfileMigrator profileMigrator, RegValuePair  sourceValue, StringCollection actualFilePaths)
		{
			string defPath = string.Empty;
			// Without a sourceValue the same collection serves as both names and sources; with
			// one, its Files list supplies the names.
			StringCollection pathNames = actualFilePaths;

			if( sourceValue != null )
			{
				pathNames = sourceValue.Files;
			}

			if (RegKeyMatch(@"General\AVEMAPS"))
			{
				// Copy in the right file extensions
				for (int p = 0; p < pathNames.Count; p++)
				{
					try
					{
						// Missing source files are skipped without logging.
						if( !System.IO.File.Exists( actualFilePaths[p] ) )
						{
                            continue;
						}

                        string copyString = pathNames[p];
                        //For this key, we want to check for %RoamableRootFolder% and
                        //set it to All Users regardless of the case: 35mm map files not migrating in 2009 upgrades.
                        string originalSrcVal =  profileMigrator.SrcProdInfo.EnvVars.Encode(pathNames[p]);
                        if (StringUtil.EqualsIgnoreCase(originalSrcVal, @"%RoamableRootFolder%Textures"))
                        {
                            copyString = originalSrcVal.Replace("%RoamableRootFolder%", @"%AllUsersRootFolder%");
                        }
                       copyString = profileMigrator.TranslateFilePath(copyString);
						// When the translated path is not in a directory the current value lists,
						// the file goes to the default location under its own name, so
						// E:\Old\wood.jpg becomes DefaultLocation\wood.jpg; with no default the
						// copy string stays empty and nothing is copied.
						if (!IsFilePathValid(profileMigrator, copyString))
						{
							string originalDir = Path.GetFileName(copyString);
							copyString = "";

							string defaultLocation = GetDefaultFromFile(profileMigrator);
							if (defaultLocation != null)
							{
								copyString = defaultLocation;
								copyString = copyString + Path.DirectorySeparatorChar + originalDir;
							}
						}

						if (copyString.Length > 0)
						{
                            // Overwrites any file already at the destination, and each copy is
                            // logged with the COPY_SUMMARY text.
                            CachedFileCopier.Copy( actualFilePaths[p], copyString, true );

							defPath = string.Format(
									ProfileMigrator.LocalResources.GetString("COPY_SUMMARY"),
									actualFilePaths[p],
									copyString);
							profileMigrator.Logger.Log2File(defPath);
							profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.FileCopy, defPath);

						}
					}
					catch (Exception IOE)
					{
						// A failure on one file is logged, sets the shared Migrator.m_bErrors
						// flag, and lets the loop continue with the next file.
						defPath = string.Format(
							ProfileMigrator.LocalResources.GetString("ERROR_FILE_IO"), 
							IOE.Message);
						profileMigrator.Logger.Log2File(defPath);
						profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error,defPath);
                        Migrator.m_bErrors = true;
					}
				}
			}
			else if( RegKeyMatchPlotFiles() )
			{
				CopyPlotFiles(profileMigrator, pathNames, actualFilePaths);
			}
            else if (RegKeyMatch(@"General\TemplatePath"))
            {
                string defaultPath = "";
                string newPath = "";
                int templateCount = 0;

                // Drawing templates, recognised by a lower-cased .dwt extension, are copied only
                // when WillMigrateTemplateFiles is set, while other files listed for this key
                // always go through CopyGeneralFile.
                for (int j = 0; j < pathNames.Count; j++)
                {
                    if (Path.GetExtension(pathNames[j]).ToLower() == ".dwt")
                    {
                        if (string.IsNullOrEmpty(defaultPath))
                        {
                            defaultPath = Path.GetDirectoryName(actualFilePaths[j]);
                            // The summary folders come from the first .dwt found, even if that
                            // file is later not copied.
                            newPath = Path.GetDirectoryName(profileMigrator.TranslateFilePath(pathNames[j]));
                        }

                        if (profileMigrator.WillMigrateTemplateFiles &&
                            CopyTemplateFile(profileMigrator, pathNames[j], actualFilePaths[j]))
                        {
                            templateCount++;
                        }
                    }
                    else
                    {
                        CopyGeneralFile(profileMigrator, pathNames[j], actualFilePaths[j]);
                    }
                }
                // The template count is reported whenever template migration is on, even when it
                // is zero; the from and to folders only when at least one template was copied.
                if (profileMigrator.WillMigrateTemplateFiles)
                {
                    string log = string.Format(ProfileMigrator.LocalResources.GetString("COPY_DRAWING_TEMPLATE_COUNT"), templateCount);
                    SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.DrawingTemplates, LogOperation.Message, SummaryReportLogCategory.MigrationItemCount,
                        log);

                    if (templateCount > 0)
                    {
                        SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.DrawingTemplates, LogOperation.Message, SummaryReportLogCategory.FromPath,
                            defaultPath);
                        SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.DrawingTemplates, LogOperation.Message, SummaryReportLogCategory.ToPath,
                            newPath);
                    }
                }
            }
            else if (RegKeyMatch(@"General\ACAD") || RegKeyMatch(@"General\Support"))
            {
                string defaultPath = "";
                string newPath = "";
                int shapeCount = 0;

                // Same pattern for .shx files gated by WillMigrateShapeFiles; other files, such as
                // a bigfont.ini that GetFiles may add, are copied regardless and not counted.
                for (int j = 0; j < pathNames.Count; j++)
                {
                    if (Path.GetExtension(pathNames[j]).ToLower() == ".shx")
                    {
                        if (profileMigrator.WillMigrateShapeFiles)
                        {
                            if (string.IsNullOrEmpty(defaultPath))
                            {
                                defaultPath = Path.GetDirectoryName(actualFilePaths[j]);
                                // As with templates, the summary folders come from the first shape
                                // file seen while shape migration is on.
                                newPath = Path.GetDirectoryName(profileMigrator.TranslateFilePath(pathNames[j]));
                            }

                            if (CopyGeneralFile(profileMigrator, pathNames[j], actualFilePaths[j]))
                            {
                                shapeCount++;
                            }
                        }
                    }
                    else
                    {
                        CopyGeneralFile(profileMigrator, pathNames[j], actualFilePaths[j]);
                    }

                }

                if (profileMigrator.WillMigrateShapeFiles)
                {
                    string log = string.Format(ProfileMigrator.LocalResources.GetString("COPY_SHAPEFILES_COUNT"), shapeCount);
                    SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.Shapes, LogOperation.Message, SummaryReportLogCategory.MigrationItemCount,
                        log);

                    if (shapeCount > 0)
                    {
                        SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.Shapes, LogOperation.Message, SummaryReportLogCategory.FromPath,
                            defaultPath);
                        SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.Shapes, LogOperation.Message, SummaryReportLogCategory.ToPath,
                            newPath);
                    }
                }
                
            }
			else
			{
				CopyGeneralFiles( profileMigrator, pathNames, actualFilePaths );
			}
		}

		/// <summary>
		/// True for the three keys whose files CopyPlotFiles handles; the two methods test the same
		/// keys, so a key added here without a branch there would copy nothing.
		/// </summary>
		private bool RegKeyMatchPlotFiles()
		{
			if( RegKeyMatch(@"General\PrinterConfigDir") )
			{
				//print device properties are migrated in CopyPrinterConfigFiles
				return true;
			}

			if( RegKeyMatch(@"General\PrinterStyleSheetDir") )
			{
				//plot style stuffs, migrated in CopyPrinterStyleSheetFiles
				return true;
			}

			if( RegKeyMatch(@"General\PrinterDescDir") )
			{
				//plot files (PMP files)
				return true;
			}

			return false;
		}

		/// <summary>
		/// Does nothing unless WillMigratePlotFiles is set, then hands each plot key to its own
		/// copier.
		/// </summary>
		private void CopyPlotFiles( ProfileMigrator profileMigrator, 
			StringCollection comparePaths, StringCollection actualFilePaths )
		{
			if ( !profileMigrator.WillMigratePlotFiles )
				return;

			//print device/printer related things are treated as plot configuration
			if ( RegKeyMatch( @"General\PrinterConfigDir" ) )
				CopyPrinterConfigFiles( profileMigrator, comparePaths, actualFilePaths );
			else if ( RegKeyMatch( @"General\PrinterStyleSheetDir" ) )
				CopyPrinterStyleSheetFiles( profileMigrator, comparePaths, actualFilePaths );
            else if (RegKeyMatch(@"General\PrinterDescDir"))
            {
                // fileCount counts only successful copies; the PMP summary is written only if no
                // PMP section exists yet, so the first entry to reach here fills it.
                int fileCount = CopyGeneralFiles(profileMigrator, comparePaths, actualFilePaths);
                if(!SummaryReportLogUtil.LogData.PlotFilesSections.DictLogElements.ContainsKey(SummaryReportLogSection.PMP))
                {
                    string log = string.Format(ProfileMigrator.LocalResources.GetString("PMP_SUMMARY_WITHOUT_PATH"), fileCount);
                    SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PMP, LogOperation.Message, SummaryReportLogCategory.MigrationItemCount,
                        log);
                    if (actualFilePaths.Count > 0)
                    {
                        // The summary folders come from the first listed file, copied or not, with
                        // the destination side from translating its source-side name.
                        string fromPath = Path.GetDirectoryName(actualFilePaths[0]);
                        string toPath = Path.GetDirectoryName(profileMigrator.TranslateFilePath(comparePaths[0]));

                        SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PMP, LogOperation.Message, SummaryReportLogCategory.FromPath,
                            fromPath);
                        SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PMP, LogOperation.Message, SummaryReportLogCategory.ToPath,
                            toPath);
                    }
                }
            }

		}

		/// <summary>
		/// Copies plotter configuration files flat, by file name, into a product-specific subfolder
		/// of the destination plotter folder, and places a shortcut there to AddPlWiz.exe. fromPath
		/// is used only for the summary; the files themselves come from actualFilePaths.
		/// </summary>
		private void CopyPrinterConfigFiles( ProfileMigrator profileMigrator, 
			StringCollection comparePaths, StringCollection actualFilePaths )
		{
			string logMsg = string.Empty;
			string defPath = GetDefaultFromFile( profileMigrator );

			// Each folder is the rule's DefaultLocation expanded for its side; with no rule, or an
			// empty expansion, it falls back to the roamable root plus plotters.
			string fromPath = profileMigrator.SourceExpand( defPath );
			if( string.IsNullOrEmpty( fromPath ) )
				fromPath = MigUtil.GetRoamableRootFolder( 
					profileMigrator.SrcProdInfo.m_regRootKey ) + "plotters";

			string toPath = profileMigrator.TargetExpand( defPath );
			if( string.IsNullOrEmpty( toPath ) )
				toPath = MigUtil.GetRoamableRootFolder( 
					profileMigrator.DestProdInfo.m_regRootKey ) + "plotters";
			
			//migrate the .PC3 files to a product specific subfolder
			//as these files directly effect (say get overwritten by) the PCP/PCS files
			// remove occurences of '<name> ' as PC3 files for different apps tend to be named that way
			toPath = toPath + "\\" + ProfileMigrator.LocalResources.GetString("PC3_FILES_DIR");
			// PC3_FILES_DIR is a format text whose placeholder receives _prodInfo.m_productName,
			// so the subfolder differs per product; GetFiles builds the same name with the source
			// product name to read these files back.
			toPath = string.Format(toPath, _prodInfo.m_productName);
            // The folder has to exist before the shortcut and the copies are written into it.
            if (!Directory.Exists(toPath))
            {
               Directory.CreateDirectory(toPath);
            }

			try
			{
				// The shortcut is built through the Windows Script Host COM object; CreateShortcut
				// only prepares it in memory and Save writes the .lnk file.
				IWshRuntimeLibrary.WshShell wshShell = new IWshRuntimeLibrary.WshShell();
				IWshRuntimeLibrary.IWshShortcut link = (IWshRuntimeLibrary.IWshShortcut)wshShell.CreateShortcut(
					toPath + "\\" + ProfileMigrator.LocalResources.GetString("ADD_PLOT_WIZARD_LNK") + ".lnk");

				// Target and icon both point at AddPlWiz.exe under the folder
				// MigUtil.GetAppInstallDir gives for the destination root; the , 0 suffix selects
				// the first icon in that file.
				link.TargetPath = MigUtil.GetAppInstallDir( profileMigrator.DestProdInfo.m_regRootKey ) +
						"AddPlWiz.exe";
				link.Description = "Autodesk Hardcopy Add-A-Plotter Wizard";
				link.WorkingDirectory = toPath;
				link.IconLocation = MigUtil.GetAppInstallDir( profileMigrator.DestProdInfo.m_regRootKey ) +
						"AddPlWiz.exe, 0";
				link.Save();

				int plotConfigCount = 0;
				for (int p = 0; p < comparePaths.Count; p++)
				{
					try
					{
						if( !File.Exists( actualFilePaths[p] ) )
						{
							continue;
						}

						// Files land directly in toPath under the name taken from comparePaths and
						// overwrite any same-named file there.
						string copyString = toPath + "\\" + Path.GetFileName( comparePaths[p] );
						CachedFileCopier.Copy( actualFilePaths[p], copyString, true );
						plotConfigCount++;

						logMsg = string.Format(
							ProfileMigrator.LocalResources.GetString("COPY_SUMMARY"),
							actualFilePaths[p],
							copyString);
						profileMigrator.Logger.Log2File(logMsg);
						profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.FileCopy, logMsg);
					}
					catch (Exception IOE)
					{
						logMsg = string.Format(
							ProfileMigrator.LocalResources.GetString("ERROR_FILE_IO"), 
							IOE.Message);
						profileMigrator.Logger.Log2File(logMsg);
						profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error, logMsg);
                        Migrator.m_bErrors = true;
                        SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.Error, LogOperation.Message, SummaryReportLogCategory.Error,
                                        logMsg);
                    }
				}
                // The summary is written once per run, only while the PlotterConfig section is
                // still absent.
                if (!SummaryReportLogUtil.LogData.PlotFilesSections.DictLogElements.ContainsKey(SummaryReportLogSection.PlotterConfig))
                {
                    string log = string.Format(ProfileMigrator.LocalResources.GetString("PLOT_CONFIG_SUMMARY_WITHOUT_PATH"), plotConfigCount);
                    SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterConfig, LogOperation.Message, SummaryReportLogCategory.MigrationItemCount,
                        log);

                    SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterConfig, LogOperation.Message, SummaryReportLogCategory.FromPath,
                                fromPath);
                    SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterConfig, LogOperation.Message, SummaryReportLogCategory.ToPath,
                                toPath);
                }
			}
			catch (Exception IOE)
			{
				// Reached when the shortcut or the summary step throws; the error is logged and
				// the PlotterConfig section is still filled, with a count of 0.
				logMsg = string.Format(
					ProfileMigrator.LocalResources.GetString("ERROR_FILE_IO"), 
					IOE.Message);
				profileMigrator.Logger.Log2File(logMsg);
				profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error, logMsg);
                Migrator.m_bErrors = true;
                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.Error, LogOperation.Message, SummaryReportLogCategory.Error,
                                logMsg);

                logMsg = string.Format(ProfileMigrator.LocalResources.GetString("PLOT_CONFIG_SUMMARY_WITHOUT_PATH"), 0);
                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterConfig, LogOperation.Message, SummaryReportLogCategory.MigrationItemCount,
                    logMsg);
                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterConfig, LogOperation.Message, SummaryReportLogCategory.FromPath,
                            fromPath);
                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterConfig, LogOperation.Message, SummaryReportLogCategory.ToPath,
                            toPath);
            }
		}

        /// <summary>
        /// Copies plot style files. Outside a Machine migration, when translating StringVal changes
        /// it, every file goes flat into one folder, the rule's default expanded for the target or
        /// else the roamable root plus Plotters\Plot Styles; otherwise each file's own path is
        /// translated.
        /// </summary>
        private void CopyPrinterStyleSheetFiles(ProfileMigrator profileMigrator, StringCollection comparePaths, StringCollection actualFilePaths)
        {
            string logMsg = string.Empty;
            //not include pc3 files
            bool isMachineMigration = profileMigrator.SrcProdInfo.m_migrationType == ProductInfo.MigrationType.Machine;
            //if the file path contains environment variables, then we want to transform it.
            bool containsEnvironmentVar = false;
            // containsEnvironmentVar is inferred rather than parsed: it is true whenever
            // translation changes the text at all, ignoring case.
            containsEnvironmentVar = !StringUtil.EqualsIgnoreCase(profileMigrator.TranslateFilePath(StringVal), StringVal);

            bool transformPlotStylePath = (!isMachineMigration && containsEnvironmentVar);
            string toPath = string.Empty;
            if (transformPlotStylePath)
            {
                toPath = GetDefaultFromFile(profileMigrator);
                toPath = profileMigrator.TargetExpand( toPath );
                if (string.IsNullOrEmpty(toPath))
                {
                    // %FreeFolder%\\Plotters\\Plot Styles
                    toPath = MigUtil.GetRoamableRootFolder(profileMigrator.DestProdInfo.m_regRootKey) + "Plotters\\Plot Styles"; 
                }
            }
            string defaultPath = "";
            string newPath = "";
            int plotStyleCount = 0;
            for (int p = 0; p < comparePaths.Count; p++)
            {
                try
                {
                    if (!File.Exists(actualFilePaths[p]))
                    {
                        continue;
                    }

                    string copyString = string.Empty;
                    if (transformPlotStylePath)
                    {
                        // Only the file name is kept, so files from different source folders meet
                        // in the one target folder and a later one overwrites an earlier one of
                        // the same name.
                        copyString = toPath + "\\" + Path.GetFileName(comparePaths[p]);
                    }
                    else
                    {
                        copyString = profileMigrator.TranslateFilePath(comparePaths[p]);
                    }
                    string dirName = Path.GetDirectoryName(copyString);
                    if (!Directory.Exists(dirName))
                    {
                        Directory.CreateDirectory(dirName);
                    }

                    // A file whose destination equals its source, ignoring case, is neither copied
                    // nor counted, so a file is never copied onto itself when translation leaves
                    // its path unchanged.
                    if (!actualFilePaths[p].Equals(copyString,StringComparison.OrdinalIgnoreCase))
                    {
                        // The summary folders come from the first file actually copied.
                        if (string.IsNullOrEmpty(defaultPath) || string.IsNullOrEmpty(newPath))
                        {
                            defaultPath = Path.GetDirectoryName(actualFilePaths[p]);
                            newPath = dirName;
                        }
                        CachedFileCopier.Copy(actualFilePaths[p], copyString, true);
                        plotStyleCount++;

                        logMsg = string.Format(
                            ProfileMigrator.LocalResources.GetString("COPY_SUMMARY"),
                            actualFilePaths[p],
                            copyString);
                        profileMigrator.Logger.Log2File(logMsg);
                        profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.FileCopy, logMsg);
                    }
                }
                catch (Exception IOE)
                {
                    logMsg = string.Format(
                        ProfileMigrator.LocalResources.GetString("ERROR_FILE_IO"),
                        IOE.Message);
                    profileMigrator.Logger.Log2File(logMsg);
                    profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.Error, logMsg);
                    Migrator.m_bErrors = true;
                    SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.Error, LogOperation.Message, SummaryReportLogCategory.Error,
                                    logMsg);
                }
            }
            // As with the other plot sections, the summary is written only while the PlotterStyle
            // section is absent.
            if (!SummaryReportLogUtil.LogData.PlotFilesSections.DictLogElements.ContainsKey(SummaryReportLogSection.PlotterStyle))
            {
                string log = string.Format(ProfileMigrator.LocalResources.GetString("PLOTSTYLE_SUMMARY_WITHOUT_PATH"), plotStyleCount);
                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterStyle, LogOperation.Message, SummaryReportLogCategory.MigrationItemCount,
                    log);

                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterStyle, LogOperation.Message, SummaryReportLogCategory.FromPath,
                            defaultPath);
                SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.PlotterStyle, LogOperation.Message, SummaryReportLogCategory.ToPath,
                            newPath);
            }


        }

		/// <summary>
		/// Returns how many files CopyGeneralFile reported as copied; missing and failed files are
		/// not counted.
		/// </summary>
		private int CopyGeneralFiles( ProfileMigrator profileMigrator, 
			StringCollection comparePaths, StringCollection actualFilePaths )
		{
			int fileCount = 0;
			for (int p = 0; p < comparePaths.Count; p++)
			{
                if (CopyGeneralFile(profileMigrator, comparePaths[p], actualFilePaths[p]))
				{
					fileCount++;
				}
			}
			return fileCount;
		}

        /// <summary>
        /// Copies one file to the translated form of comparePath, creating the folder and
        /// overwriting an existing file, and returns true on success, false when the source is
        /// missing or any step throws.
        /// </summary>
        private bool CopyGeneralFile(ProfileMigrator profileMigrator, string comparePath, string actualFilePath)
        {
            string logMsg = string.Empty;
            string copyString = string.Empty;

            try
            {
                if (!File.Exists(actualFilePath))
                {
                    return false;
                }

                //  Translates the file path to reflect environment variable replacements
                copyString = profileMigrator.TranslateFilePath(comparePath);

                //create the dir if necessary
                string dirName = Path.GetDirectoryName(copyString);
                if (!string.IsNullOrEmpty(dirName) && !Directory.Exists(dirName))
                {
                    Directory.CreateDirectory(dirName);
                }

                CachedFileCopier.Copy(actualFilePath, copyString, true);

                logMsg = string.Format(
                    ProfileMigrator.LocalResources.GetString("COPY_SUMMARY"),
                    comparePath,
                    copyString);
                profileMigrator.Logger.Log2File(logMsg);
                profileMigrator.Logger.LogXMLElement(LogOperation.Registry, LogCategory.FileCopy, logMsg);

                string ext = Path.GetExtension(copyString).ToLower();
                // After a menu file with extension .cuix, .cui, .mnu or .mns is copied, the .mnr
                // files named after it in the destination folder are deleted, so for
                // C:\S\menu.cuix both C:\S\menu_light.mnr and C:\S\menu.mnr go.
                if (ext == ".cuix" || ext == ".cui" || ext == ".mnu" || ext == ".mns")
                {
                    string lightMenu = Path.Combine(Path.GetDirectoryName(copyString), Path.GetFileNameWithoutExtension(copyString)) + "_light.mnr";
                    string nonLightMenu = Path.ChangeExtension(copyString, "mnr");
                    MigUtil.DeleteFile(lightMenu, false);
                    MigUtil.DeleteFile(nonLightMenu, false);
                }
            }
            catch (Exception IOE)
            {
                logMsg = string.Format(
                    ProfileMigrator.LocalResources.GetString("ERROR_FILE_IO"),
                    IOE.Message);
                profileMigrator.Logger.Log2File(logMsg);
                LogCategory category = LogCategory.Error;

                // Access denied while copying an ACAD or ColorBookLocation file into a destination
                // that encodes to %InstallFolder% is logged as HiddenError instead of Error;
                // m_bErrors is set in every case.
                if (IOE is UnauthorizedAccessException)
                {
                    //Errors are getting displayed while migrating user settings from AutoCAD 2005 to AutoCAD 2007
                    //Suppress error messages gracefully when UnauthorizedAccession Exception occurs while copying some support files over to %InstallFolder%
                    if (RegKeyMatch(@"General\ACAD") || RegKeyMatch(@"General\ColorBookLocation"))
                    {
                        if (profileMigrator.DestProdInfo.EnvVars.Encode(copyString).StartsWith("%InstallFolder%", StringComparison.InvariantCultureIgnoreCase))
                        {
                            category = LogCategory.HiddenError;
                        }
                    }
                }

                profileMigrator.Logger.LogXMLElement(LogOperation.Registry, category, logMsg);
                Migrator.m_bErrors = true;

                // For PMP files the error also goes to the plot summary's Error section, but only
                // while no PMP section exists; shape file errors go to the Shapes section.
                if (RegKeyMatch(@"General\PrinterDescDir"))
                {
                    //if PMP paths doesn't exisit, we have to put this op in Plot Files->PMP Files.
                    if (!SummaryReportLogUtil.LogData.PlotFilesSections.DictLogElements.ContainsKey(SummaryReportLogSection.PMP))
                    {
                        SummaryReportLogUtil.LogData.AddPlotFilesXMLElement(SummaryReportLogSection.Error, LogOperation.Message, SummaryReportLogCategory.Error,
                            logMsg);
                    }
                }
                if(Path.GetExtension(comparePath).ToLower() == ".shx")
                {
                    SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.Shapes, LogOperation.Message, SummaryReportLogCategory.Error,
                            logMsg);
                }
                return false;
            }

            return true;
        }

        /// <summary>
        /// Migrate a template file. This assumes we;
        /// 1) encountered a template file listed in the registry
        /// 2) template is in the Roaming Template folder
        /// </summary>
        private bool CopyTemplateFile( ProfileMigrator profileMigrator, string comparePath, string actualFilePath )
        {
            string logMsg = string.Empty;
            string copyString = string.Empty;

            try
            {
                if (!File.Exists( actualFilePath ))
                {
                    return false;
                }

                //  Translates the file path to reflect environment variable replacements
                copyString = profileMigrator.TranslateFilePath( comparePath );
                
                //create the dir if necessary
                String dirName = Path.GetDirectoryName( copyString );
                if (!string.IsNullOrEmpty( dirName ) && !Directory.Exists( dirName ))
                {
                    Directory.CreateDirectory( dirName );
                }
                // For example, with StringVal C:\T, C:\T\a.dwt replaces an existing destination
                // a.dwt, while D:\Other\a.dwt is copied only if no destination file exists; the
                // folder comparison ignores case.
                if (Path.GetDirectoryName( actualFilePath ).Equals( StringVal, StringComparison.InvariantCultureIgnoreCase ) ||
                    !File.Exists( copyString ))
                {
                    CachedFileCopier.Copy( actualFilePath, copyString, true );
                }
                else
                {
                    return false;
                }
                logMsg = string.Format(
                    ProfileMigrator.LocalResources.GetString( "COPY_SUMMARY" ),
                    comparePath,
                    copyString );
                profileMigrator.Logger.Log2File( logMsg );
                profileMigrator.Logger.LogXMLElement( LogOperation.Registry, LogCategory.FileCopy, logMsg );
                return true;
            }
            catch (Exception IOE)
            {
                logMsg = string.Format(
                    ProfileMigrator.LocalResources.GetString( "ERROR_FILE_IO" ),
                    IOE.Message );
                profileMigrator.Logger.Log2File( logMsg );
                profileMigrator.Logger.LogXMLElement( LogOperation.Registry, LogCategory.Error, logMsg );
                Migrator.m_bErrors = true;
                SummaryReportLogUtil.LogData.AddGeneralXMLElement(SummaryReportLogSection.DrawingTemplates, LogOperation.Message, SummaryReportLogCategory.Error,
                            logMsg);
                return false;
            }
        }

		/// <summary>
		/// Builds the list of source files behind this entry's value, taking files only from listed
		/// folders that equal the product's default folder for the key, so folders a user added
		/// elsewhere contribute no files. The keys are tested in order ACAD or Support, PMP, plot
		/// styles, textures, templates and plotter configuration; any other key gives an empty
		/// collection.
		/// </summary>
		internal override StringCollection GetFiles(ProfileMigrator caller, string profileName)
		{
			//returned collection of files with expanded relative path names
			StringCollection col = new StringCollection();

			if (RegKeyMatch(@"General\ACAD") || RegKeyMatch(@"General\Support"))
			{
				string bigFontFile = null;

				// bigfont.ini is looked up in the default support search when no profile is named,
				// else in that profile's support paths, and is added only if the found file
				// exists.
				if (profileName == null || profileName.Length == 0)
				{
					bigFontFile = 
						Migrator.FindFirstDefaultSupportFile(
						_prodInfo.isAcad,
						"bigfont.ini", 
						_prodInfo.m_regRootKey);
				}
				else
				{
					bigFontFile = 
						Migrator.FindFirstProfileSupportFile(
						_prodInfo.isAcad,
						"bigfont.ini", 
						_prodInfo.m_regRootKey + "\\profiles\\" + profileName);
				}
				if (bigFontFile != null && File.Exists(bigFontFile))
				{
					col.Add(bigFontFile);
				}

                // Shape files come only from a listed folder equal, ignoring case, to the roamable
                // root plus Support.
                string defaultShapeNames = MigUtil.GetRoamableRootFolder(_prodInfo.m_regRootKey) +
                    "Support";

                foreach ( string actualPath in GetActualPathList( StringVal ) )
                {
                    if ( StringUtil.EqualsIgnoreCase( defaultShapeNames, actualPath ) )
                    {
                        string[] arr = CreateFileList( actualPath, "shx" );
                        if ( arr != null )
                        {
                            col.AddRange( arr );
                        }
                    }
                }
			}
			else if (RegKeyMatch(@"General\PrinterDescDir"))
			{
				// The PMP folder is the rule's default expanded for the source, or else the
				// roamable root plus Plotters\PMP Files.
				string defMigPMPDir = GetDefaultFromFile(caller);
				defMigPMPDir = caller.SourceExpand(defMigPMPDir);
				if (string.IsNullOrEmpty(defMigPMPDir))
				{   // %FreeFolder%\\Plotters\\PMP Files
					defMigPMPDir = MigUtil.GetRoamableRootFolder(_prodInfo.m_regRootKey) +
						"Plotters\\PMP Files";
				}

                foreach ( string actualPath in GetActualPathList( StringVal ) )
                {
                    if ( StringUtil.EqualsIgnoreCase( defMigPMPDir, actualPath ) )
                    {
                        string[] arr = CreateFileList( actualPath, "pmp" );
                        if ( arr != null )
                        {
                            col.AddRange( arr );
                        }
                    }
                }
			}
			else if (RegKeyMatch(@"General\PrinterStyleSheetDir"))
			{
				string defMigPlotDir = GetDefaultFromFile(caller);
				defMigPlotDir = caller.SourceExpand(defMigPlotDir);
				if (string.IsNullOrEmpty(defMigPlotDir))
				{
					// Without a rule the folder depends on the release: sources where
					// IsBeforeGator holds use the roamable root plus Plot Styles, later ones
					// Plotters\Plot Styles.
					if ( _prodInfo.IsBeforeGator() )
					{
						//
						// under AP19, this key used to be 
						// %FreeFolder%\\Plot Styles
						//
						defMigPlotDir = MigUtil.GetRoamableRootFolder( _prodInfo.m_regRootKey ) +		//use only Roaming values 
							"Plot Styles"	;	//use only Roaming values 
					}
					else
					{
						// %FreeFolder%\\Plotters\\Plot Styles
						defMigPlotDir = MigUtil.GetRoamableRootFolder( _prodInfo.m_regRootKey ) +		//use only Roaming values
							"Plotters\\Plot Styles";
					}
				}
				else
				{	// if (after Gator and) this is a Gator or post Gator registry key
					// but somebody pulled over an Autocad.AP18 registry, we need to strip off
					// \\Plotters
					if ( _prodInfo.IsBeforeGator() )
					{
						// Replace removes every \Plotters occurrence and is case-sensitive.
						defMigPlotDir = defMigPlotDir.Replace("\\Plotters","");
					}
				}

				foreach ( string actualPath in GetActualPathList( StringVal ) )
				{
					if ( actualPath.Length == 0 )
						continue;

                    string localPath = actualPath;
					// A single trailing backslash is dropped, so C:\Styles\ matches C:\Styles.
					if ( localPath.EndsWith( "\\", StringComparison.Ordinal ) )
					{
                        localPath = localPath.Substring( 0, localPath.Length - 1 );
                    }

					if (StringUtil.EqualsIgnoreCase(defMigPlotDir, localPath))
					{
						// For the matching folder both the stb and the ctb file lists are added.
						string[] arr = CreateFileList(localPath, "stb");

						if (arr != null)
						{
							col.AddRange(arr);
						}
						arr = CreateFileList(localPath, "ctb");
						if (arr != null)
						{
							col.AddRange(arr);
						}
					}
					else
					{
						// update an existing hot link to the plot styles Wizard
						IWshRuntimeLibrary.WshShell wshShell = new IWshRuntimeLibrary.WshShell();
						// In any other listed folder, CreateShortcut loads the plot style shortcut
						// when its .lnk already exists; a non-empty TargetPath shows that it does,
						// and only then is it repointed at StyShWiz.exe and saved, so no new
						// shortcut is created here.
						IWshRuntimeLibrary.IWshShortcut link = (IWshRuntimeLibrary.IWshShortcut)wshShell.CreateShortcut(
							localPath + "\\" + ProfileMigrator.LocalResources.GetString("ADD_PLOT_STYLE_LNK") + ".lnk");

						if (link.TargetPath.Length > 0)
						{
							link.TargetPath = MigUtil.GetAppInstallDir( 
									_prodInfo.m_regRootKey ) +
									"StyShWiz.exe";
							link.WorkingDirectory = localPath;
							link.IconLocation = MigUtil.GetAppInstallDir( 
									_prodInfo.m_regRootKey ) +
									"StyShWiz.exe, 0";
							link.Save();
						}
					}
				}
			}
			else if (RegKeyMatch(@"General\AVEMAPS"))
			{
				// Sources where IsBeforePostRio holds keep textures under the local root plus
				// Textures.
				if (_prodInfo.IsBeforePostRio() )
				{
					string defMigAvemapsDir = 
						MigUtil.GetLocalRootFolder(_prodInfo.m_regRootKey) + "Textures";

                    foreach ( string actualPath in GetActualPathList( StringVal ) )
                    {
                        if ( StringUtil.EqualsIgnoreCase( defMigAvemapsDir, actualPath ) )
                        {
                            // Textures list every file with pattern *.*, where the other keys pass
                            // a bare extension to CreateFileList.
                            string[] arr = CreateFileList( actualPath, "*.*" );
                            if ( arr != null )
                            {
                                col.AddRange( arr );
                            }
                        }
                    }
				}
				else // software version is PostRio or later
				{
					// PostRio and later sources use three all-users texture folders, and a listed
					// folder matches any of them, ignoring case.
					StringCollection defDirNames = new StringCollection();
					defDirNames.Add(
						MigUtil.GetAllUsersFolder(_prodInfo.m_regRootKey) + "Textures");
					defDirNames.Add(
						MigUtil.GetAllUsersFolder(_prodInfo.m_regRootKey) + "Textures\\Bump");
					defDirNames.Add(
						MigUtil.GetAllUsersFolder(_prodInfo.m_regRootKey) + "Textures\\Cutout");

                    foreach ( string actualPath in GetActualPathList( StringVal ) )
                    {
                        if ( StringCollectionUtil.IgnoreCaseIndex( defDirNames, actualPath ) > -1 )
                        {
                            string[] arr = CreateFileList( actualPath, "*.*" );
                            if ( arr != null )
                            {
                                col.AddRange( arr );
                            }
                        }
                    }
				}
			}
			else if (RegKeyMatch(@"General\TemplatePath"))
			{
                // Templates are listed only when the whole value equals the local root plus
                // Template, compared without splitting or expanding.
                if(StringUtil.EqualsIgnoreCase( 
					MigUtil.GetLocalRootFolder(_prodInfo.m_regRootKey) + "Template", StringVal))
                {
                    string[] arr = GetTemplateAndSheetFileList( StringVal );
                    if ( arr != null && arr.Length > 0)
                    {
                        col.AddRange( arr );
                    }
                }
			}
            else if (RegKeyMatch(@"General\PrinterConfigDir"))
            {
                // The plotter folder is the rule's default expanded for the source, or else the
                // source's roamable root plus plotters.
                string defMigPCPDir = GetDefaultFromFile(caller);
                defMigPCPDir = caller.SourceExpand(defMigPCPDir);
                if (string.IsNullOrEmpty(defMigPCPDir))
                {   // %FreeFolder%\\Plotters
                    defMigPCPDir = MigUtil.GetRoamableRootFolder(caller.SrcProdInfo.m_regRootKey) +
                        "plotters";
                }

                foreach ( string actualPath in GetActualPathList( StringVal ) )
                {
                    if ( StringUtil.EqualsIgnoreCase( defMigPCPDir, actualPath ) )
                    {
                        Dictionary<string, string> pc3Dict = new Dictionary<string, string>();

						// add pc3 files from the plotters folder
                        string tempPath = actualPath;
                        string[] arr = CreateFileList( tempPath, "pc3" );

                        // Keyed by file name so that a same-named file from the product subfolder,
                        // added next, replaces the one from the plotters folder; plotters\A.pc3
                        // plus the subfolder's A.pc3 leave only the subfolder's path.
                        if ( arr != null )
                        {
							// filter out files in Plotters\<ProductName>
							pc3Dict = arr.ToDictionary( item => Path.GetFileName( item ), item => item );
                        }
						// add pc3 files from the product specific subfolder
                        string productSpecificFolder = "";
						// remove occurences of '<name> ' as PC3 files for different apps tend to be named that way
						productSpecificFolder = tempPath + "\\" + ProfileMigrator.LocalResources.GetString("PC3_FILES_DIR");
						// Uses the source product name, matching the subfolder
						// CopyPrinterConfigFiles creates for a product.
						productSpecificFolder = string.Format( productSpecificFolder, caller.SrcProdInfo.m_productName );
                        if ( Directory.Exists( productSpecificFolder ) )
                        {
							// do these after migrating down the GetFiles so they'll override
							tempPath = productSpecificFolder;
                            arr = CreateFileList( tempPath, "pc3" );
                            if ( arr != null )
                            {
                                // add the ones in here into the dictionary, since they will be filtered out later.
                                Array.ForEach( arr, item =>
                                {
                                    string key = Path.GetFileName( item );
                                    pc3Dict[key] = item;
                                } );
                            }
                        }
                        // Dictionary values are added in enumeration order, which Dictionary does
                        // not guarantee to match insertion.
                        col.AddRange( pc3Dict.Values.ToArray() );
                    }
                }
            }
			return col;
		}

		/// <summary>
		/// Splits the value on semicolons, at most 100 pieces with empties removed, expands each
		/// with _prodInfo's EnvVars, and drops entries equal to an earlier one ignoring case while
		/// keeping first-seen order, so C:\S;c:\s;D:\T gives C:\S and D:\T.
		/// </summary>
		private List<string> GetActualPathList( string stringValPath )
		{
			string[] paths = stringValPath.Split(
				new char[] { ';' },
				100,
				StringSplitOptions.RemoveEmptyEntries );
			List<string> pathList = new List<string>();

			foreach ( string path in paths )
			{
				string expandedPath = _prodInfo.EnvVars.Expand( path );
				if ( !pathList.Contains( expandedPath, StringComparer.InvariantCultureIgnoreCase ) )
				{
					pathList.Add( expandedPath );
				}
			}
			return pathList;
		}

		/// <summary>
		/// Lists the value names of the HKCU key for NodeName, or returns null when the key is
		/// missing, so null means no key while an empty collection means a key with no values.
		/// </summary>
		internal override StringCollection GetSrcValueNames()
		{
			RegistryKey srcKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(
                MigUtil.StripWOWFromCURegKey(NodeName));
			if (srcKey == null)
			{
				return null;
			}
			
			string[] valNames = srcKey.GetValueNames();

			StringCollection retCollection = new StringCollection();
			retCollection.AddRange(valNames);

			return retCollection;
		}

		/// <summary>
		/// Returns the raw stored value, or null when the key is missing; RegistryKey.GetValue also
		/// returns null for a name that does not exist.
		/// </summary>
		internal override object GetSrcValue(string value)
		{
			RegistryKey srcKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(NodeName));
			if (srcKey == null)
			{
				return null;
			}
			return srcKey.GetValue(value);
		}

		/// <summary>
		/// Lists the subkey names of the HKCU key for NodeName, with null for a missing key and an
		/// empty collection for a key without subkeys.
		/// </summary>
		internal override StringCollection GetSrcSubKeyNames()
		{
			RegistryKey srcKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(MigUtil.StripWOWFromCURegKey(NodeName));
			if (srcKey == null)
			{
				return null;
			}
			string[] subKeyNames = srcKey.GetSubKeyNames();

			StringCollection retCollection = new StringCollection();
			retCollection.AddRange(subKeyNames);

			return retCollection;
		}
		#endregion

	}
}
