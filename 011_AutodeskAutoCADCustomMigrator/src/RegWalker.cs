/*
 * Copies a registry subtree depth-first, either from a source product to a destination product or
 * from a destination node to a backup node. Walk and CreateBackup prepare the source and
 * destination RegEntry objects. MigrateNode then copies each value and recurses into each subkey,
 * asking the ValidateRegEntry delegate about every value and subkey. Each product's migration type
 * picks MachineRegEntry or MigrateRegEntry, and that choice decides how referenced files are
 * handled. The caller's ProfileName is set while profile subkeys are walked and is read when files
 * are collected.
 */
using System.Collections.Specialized;
using Microsoft.Win32;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public class RegWalker
    {

        /// <summary>
        /// MigrateNode skips an item only on Ignore and passes any other action unchanged to
        /// WriteDestinationValue.
        /// </summary>
        public enum RegEntryAction { Migrate, ForceMigrate, Copy, Ignore, ZipMigrate };

        public delegate RegEntryAction ValidateRegEntry(RegEntry oRegEntry, string DestRootKey, object Caller);

        ProductInfo _srcProd;
        ProductInfo _destProd;

        public RegWalker(ProductInfo srcProd, ProductInfo destProd)
        {
            _srcProd = srcProd;
            _destProd = destProd;
        }

        /*
        * walk the given node and all it's children.
        */
        public bool Walk(string node, ValidateRegEntry regEntryValidator, bool bDeleteDestNode, ProfileMigrator Caller)
        {
            RegEntry srcRegEntry;

            // GetRegEntryFromFile can return null, which makes Walk return false before anything
            // is written.
            if (Caller.SrcProdInfo.m_migrationType == ProductInfo.MigrationType.Machine)
                srcRegEntry = _srcProd.GetRegEntryFromFile(_srcProd.m_regRootKey + node);
            else
                srcRegEntry = new MigrateRegEntry(_srcProd.m_regRootKey + node, _srcProd);

            if (srcRegEntry == null)
                return false;

            RegEntry destRegEntry;

            if (Caller.DestProdInfo.m_migrationType == ProductInfo.MigrationType.Machine)
                destRegEntry = new MachineRegEntry(_destProd.m_regRootKey + node, _destProd);
            else
                destRegEntry = new MigrateRegEntry(_destProd.m_regRootKey + node, _destProd);

            // The comparison ignores case. The destination profile root is created without being
            // deleted, so existing profiles stay; MigrateNode clears and recreates only the
            // profiles it accepts.
            if (srcRegEntry.NodeName.ToLowerInvariant().EndsWith("\\profiles", System.StringComparison.Ordinal))
            {
                srcRegEntry.rootProfileNode = true;
                destRegEntry.rootProfileNode = true;
                destRegEntry.CreateDestinationEntry();
            }
            else
            {
                destRegEntry.DeleteDestinationEntry();      //always start off with a clean slate
                destRegEntry.CreateDestinationEntry();
            }

            MigrateNode(srcRegEntry, destRegEntry, regEntryValidator, Caller, true);
            return true;
        }


        public bool CreateBackup(string node, string backupNode, ValidateRegEntry regEntryValidator, bool bDeleteDestNode, ProfileMigrator Caller)
        {
            // Both checks look under HKEY_CURRENT_USER, using the root key as returned by
            // MigUtil.StripWOWFromCURegKey. An existing backup or a missing source returns false
            // with nothing written.
            RegistryKey key = Registry.CurrentUser;
            if (key.OpenSubKey(MigUtil.StripWOWFromCURegKey(_destProd.m_regRootKey) + backupNode) != null)
                return false;

            if (key.OpenSubKey(MigUtil.StripWOWFromCURegKey(_destProd.m_regRootKey) + node) == null)
                return false;

            // Both entries belong to the destination product and files are not migrated, so only
            // values and subkeys are copied.
            MigrateRegEntry srcRegEntry = new MigrateRegEntry(_destProd.m_regRootKey + node, _destProd);
            MigrateRegEntry destRegEntry = new MigrateRegEntry(_destProd.m_regRootKey + backupNode, _destProd);

            destRegEntry.CreateDestinationEntry();      
            MigrateNode(srcRegEntry, destRegEntry, regEntryValidator, Caller, false);
            return true;
        }

        void MigrateNode(RegEntry srcRegEntry, RegEntry destRegEntry, ValidateRegEntry regEntryValidator, ProfileMigrator Caller, bool bMigrateFiles)
        {

            // Values are copied before subkeys, so each key is filled before the walk goes down
            // into its children.
            StringCollection srcValues = srcRegEntry.GetSrcValueNames();
            if (srcValues != null)
            {
                foreach (string sValueName in srcValues)
                {
                    // Loads this value into the source entry so the validator can inspect it; the
                    // destination copy reads the value from the source again.
                    srcRegEntry.SetCurrentValue(sValueName, srcRegEntry.GetSrcValue(sValueName));

                    RegEntryAction e = regEntryValidator(srcRegEntry, _srcProd.m_regRootKey, Caller);
                    if (e != RegEntryAction.Ignore)
                    {
                        destRegEntry.SetCurrentValue(sValueName, srcRegEntry.GetSrcValue(sValueName));
                        destRegEntry.WriteDestinationValue(Caller, e);
                        if (bMigrateFiles)
                        {
                            // A MigrateRegEntry destination gets CopyFiles only when the file list
                            // for the current profile is non-empty. The RegValuePair is looked up
                            // only for a MachineRegEntry source. A MachineRegEntry destination
                            // always gets nulls.
                            if (destRegEntry is MigrateRegEntry)
                            {
                                StringCollection sc = srcRegEntry.GetFiles(Caller, Caller.ProfileName);
                                if (sc.Count > 0)
                                {
                                    RegValuePair srcValue = null;
                                    if (srcRegEntry is MachineRegEntry)
                                        srcValue = ((MachineRegEntry)srcRegEntry).Values.FindWithName(sValueName);
                                    // In case files migrate, record the information to be
                                    // used by the file copying routines.
                                    destRegEntry.CopyFiles(Caller, srcValue, sc);
                                }
                            }
                            else
                                destRegEntry.CopyFiles(Caller, null, null);
                        }
                    }
                }
            }

            StringCollection srcKeys = srcRegEntry.GetSrcSubKeyNames();
            if (srcKeys != null)
            {
                foreach (string s in srcKeys)
                {
                    // rootProfileNode is set only on the entry marked in Walk, so its direct
                    // subkeys are profiles. For example, subkey Default under ...\Profiles sets
                    // ProfileName to Default for everything below it.
                    if (srcRegEntry.rootProfileNode)
                    {
                        Caller.ProfileName = s;
                        string sTmp = 
                            string.Format(
                                ProfileMigrator.LocalResources.GetString("LOG_PROFILE_HEADER"),
                            Caller.ProfileName);
                        Caller.Logger.LogXMLElement(LogOperation.Registry, LogCategory.ProfileMigrated, sTmp);
                    }

                    RegEntryAction e = RegEntryAction.Migrate;
                    RegEntry src, dest;

                    // Children keep the kind of their parent; a child read from file can be null
                    // and is then skipped with its subtree.
                    if (srcRegEntry is MachineRegEntry)
                        src = _srcProd.GetRegEntryFromFile(srcRegEntry.NodeName + "\\" + s);
                    else
                        src = new MigrateRegEntry(srcRegEntry.NodeName + "\\" + s, _srcProd);


                    if (destRegEntry is MachineRegEntry)
                        dest = new MachineRegEntry(destRegEntry.NodeName + "\\" + s, _destProd);
                    else
                        dest = new MigrateRegEntry(destRegEntry.NodeName + "\\" + s, _destProd);

                    if (src != null)
                    {
                        e = regEntryValidator(src, _srcProd.m_regRootKey, Caller);
                        if (e != RegEntryAction.Ignore)
                        {
                            // Each accepted profile is deleted and recreated, while other subkeys
                            // are only created.
                            if (srcRegEntry.rootProfileNode)
                            {
                                dest.DeleteDestinationEntry(); //start off with a clean slate for this profile
                            }
                            dest.CreateDestinationEntry();
                            MigrateNode(src, dest, regEntryValidator, Caller, bMigrateFiles);
                        }
                    }
                }
            }
        }
    }
}
