/*
 * Reads a migration XML profile to look up default locations by registry key, and describes one
 * installed AutoCAD or AutoCAD LT product that settings are migrated from or to.
 * MigrationProfileUtil deserializes the XML once in its constructor and answers GetDefaultPath
 * queries from the first application profile's transfer rules. ProductInfo is filled through its
 * public fields and PostProcessDataFile. It then classifies the product by its ID, maps its
 * numeric version to a Customization.Version, and finds cached support folders and the main CUIX
 * file. Its version checks compare m_dVersion against a static table of ACAD/LT release number
 * pairs registered at type initialization.
 */
using Autodesk.AutoCAD.AcZipInterface;
using Autodesk.AutoCAD.Customization;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace Autodesk.AutoCAD.CustomMigrator
{
    public class MigrationProfileUtil
    {
        /// <summary>
        /// Stays null when the XML cannot be deserialized, so GetDefaultPath must tolerate a
        /// missing profile.
        /// </summary>
        private MigrationAppProfile _appProfile;

        public MigrationProfileUtil(string xmlFilePath)
        {
            // Loading happens eagerly, so a missing file surfaces as an exception from this
            // constructor rather than on the first query.
            initXmlFile(xmlFilePath);
        }

        private void initXmlFile(string XMLFileFullPath)
        {
            // deserialize the XML
            XmlSerializer serializer = new XmlSerializer(typeof(Migration));
            StreamReader reader = new System.IO.StreamReader(XMLFileFullPath);
            Migration _migration;

            try
            {
                // XmlSerializer reports malformed or mismatched XML as InvalidOperationException;
                // catching it leaves _appProfile null and every later lookup returns an empty
                // string.
                _migration = (Migration)serializer.Deserialize(reader);
            }
            catch (InvalidOperationException)
            {
                return;
            }
            _appProfile = _migration.AppProfile[0];  // only take the first applicaition profile for now.
        }

        /// <summary>
        /// Walks the transfer rules in order and returns the DefaultLocation of the first rule
        /// whose SrcRegKey matches regKey ignoring case. For example, "Profiles" matches a rule
        /// keyed "PROFILES". Returns string.Empty when there is no profile, no rules or no match,
        /// so callers test for empty rather than null.
        /// </summary>
        public string GetDefaultPath(string regKey)
        {
            if(_appProfile == null || _appProfile.TransRule == null)
            {
                return string.Empty;
            }

            foreach (MigrationAppProfileTransRule rule in _appProfile.TransRule)
            {
                // Rules without a DefaultLocation are skipped even if their key matches, letting a
                // later rule with the same key supply the path.
                if (rule.DefaultLocation != null)
                {
                    if (string.Compare(regKey, rule.SrcRegKey, StringComparison.OrdinalIgnoreCase) == 0)
                        return rule.DefaultLocation;
                }
            }

            return string.Empty;
        }
    }

    public class ProductInfo
    {
        private EnvVar _envVars;
        /// <summary>
        /// Selects between migration driven by registry data and by machine data.
        /// </summary>
        public ProductInfo.MigrationType m_migrationType;
        public DataFile dataFile;
        public ZipInterface zipInt;
        public string m_zipExtractDir;
        public string m_zipFileName;
        public string m_product;
        public string m_productName;
        public string m_version;
        public double m_dVersion;
        public string m_productId;
        public string m_productTag;
        public string m_languageTag;
        public string m_displayName;
        public string m_regRootKey;
        public string m_languagefolder;
        public string m_installDir;
        public string m_productTagId;

        public EnvVar EnvVars
        {
            get { return _envVars; }
        }

        public ProductInfo()
        {
            _envVars = new EnvVar();
        }

        public enum MigrationType
        {
            Registry,
            Machine
        }

        /// <summary>
        /// True only for the ID "ACAD" compared case-insensitively with invariant culture; a null
        /// ID gives false instead of throwing.
        /// </summary>
        public bool isAcad
        {
            get
            {
                if (null == m_productId)
                    return false;
                return String.Compare(m_productId, "ACAD", true, System.Globalization.CultureInfo.InvariantCulture) == 0;
            }
        }

        /// <summary>
        /// LT products may carry either "ACLT" or "ACADLT" as their ID, and both count as LT here.
        /// </summary>
        public bool isLT
        {
            get
            {
                if (null == m_productId)
                    return false;

                if (String.Compare(m_productId, "ACLT", true, System.Globalization.CultureInfo.InvariantCulture) == 0 ||
                   String.Compare(m_productId, "ACADLT", true, System.Globalization.CultureInfo.InvariantCulture) == 0)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// Pairs the full-product release number with the LT release number of the same release, so
        /// LT version numbers can be translated.
        /// </summary>
        private class ACADVersionNumber
        {

            /// <summary>
            /// List of all the AutoCAD versions
            /// </summary>
            public static List<ACADVersionNumber> AutoCADVersions;

            /// <summary>
            /// Creates the list before any Register call; ProductInfo's static field initializers
            /// at the end of the class call Register, and this constructor runs first.
            /// </summary>
            static ACADVersionNumber()
            {
                AutoCADVersions = new List<ACADVersionNumber>();
            }


            /// <summary>
            /// Helper function to register a new product version
            /// </summary>
            /// <param name="acadVersion">the version number of ACAD</param>
            /// <param name="ltVersion">the corresponding version number for ACADLT</param>
            /// <returns></returns>
            public static ACADVersionNumber Register(double acadVersion, double ltVersion)
            {
                ACADVersionNumber o = new ACADVersionNumber();

                o.ACADVer = acadVersion;
                o.LTVer = ltVersion;

                // Entries are appended in the order of ProductInfo's static field declarations,
                // which is also the order LtVersionToAcadVersion searches.
                AutoCADVersions.Add(o);

                return o;
            }

            public double ACADVer { get; set; }
            public double LTVer { get; set; }

            /// <summary>
            /// Convert an ACADLT Version to ACAD version
            /// </summary>
            /// <param name="ltVersion"></param>
            /// <returns></returns>
            public static double LtVersionToAcadVersion(double ltVersion)
            {
                // Uses exact double equality, which works because LT versions come from the same
                // literals used at registration. For example, 29.0 yields 24.2, and an
                // unregistered value such as 19.0 yields 0.0.
                foreach (ACADVersionNumber v in AutoCADVersions)
                {
                    if (v.LTVer == ltVersion)
                        return v.ACADVer;
                }
                return 0.0;
            }
        }

        /// <summary>
        /// Converts m_dVersion into a major/minor Revision and returns its Compatibility value. Any
        /// failure in parsing or construction falls back to Watt2026.
        /// </summary>
        public Autodesk.AutoCAD.Customization.Version Version
        {
            get
            {
                Autodesk.AutoCAD.Customization.Version ver =
                    Autodesk.AutoCAD.Customization.Version.Watt2026;
                try
                {
                    double dver = m_dVersion;
                    // For LT products the ACAD number is substituted first; for example, LT 30.0
                    // becomes 24.3 before formatting.
                    if (isLT)
                    {
                        // LT has its own versions, so map the version number back to the ACAD version
                        // number so we can pass it to Revision
                        dver = ACADVersionNumber.LtVersionToAcadVersion(m_dVersion);
                    }
                    // Formatting with en-US guarantees '.' as the decimal separator, so the Split
                    // below works under any current culture. With "f1", 24.2 becomes "24.2" and
                    // gives Revision(24, 2, 0), while 25 becomes "25.0" and gives minor 0.
                    System.Globalization.NumberFormatInfo numberInfo = new System.Globalization.CultureInfo("en-US", false).NumberFormat;
                    string[] vvv = dver.ToString("f1", numberInfo).Split('.');
                    Autodesk.AutoCAD.Customization.Revision rev =
                        new Autodesk.AutoCAD.Customization.Revision(int.Parse(vvv[0]), int.Parse(vvv[1]), 0);
                    ver = rev.Compatibility;
                }
                catch
                {
                    // ignore
                }
                return ver;
            }
        }

        /// <summary>
        /// Treats "ACLT" and "ACADLT" as the same product in either order, and otherwise compares
        /// IDs case-insensitively; a null on either side gives false.
        /// </summary>
        public bool idEquals(string prodId)
        {
            if (m_productId == null || prodId == null)
                return false;
            if (m_productId.ToUpper() == "ACLT" && prodId.ToUpper() == "ACADLT")
                return true;
            if (m_productId.ToUpper() == "ACADLT" && prodId.ToUpper() == "ACLT")
                return true;
            return String.Compare(m_productId, prodId, true, System.Globalization.CultureInfo.InvariantCulture) == 0;
        }

        /// <summary>
        /// Returns the display name, which is null until m_displayName is assigned.
        /// </summary>
        public override string ToString()
        {
            return m_displayName;
        }

        // this has to be called after the data is loaded from SetupDef.xml file
        public void PostProcessDataFile()
        {
            // dataFile must already be set; these copies overwrite any values placed in the fields
            // earlier.
            m_productId = dataFile.ProductID;
            m_productName = dataFile.ProductName;
            m_version = dataFile.Version;
            m_regRootKey = dataFile.RegRootKey;
            m_productTag = dataFile.ProductTag;

            // set the prod info so we normalize the path for those reg that we should normalize
            foreach (RegEntry re in dataFile.RegNodes)
            {
                // Gives each registry entry a back-reference to this product so it can normalize
                // its paths using this product's data.
                re._prodInfo = this;
            }

            foreach (string s in dataFile.EnvVars.Keys)
            {
                // Copies every environment variable from the data file into this product's EnvVar
                // collection, passing true as the third argument of each Add.
                EnvVars.Add(s, dataFile.EnvVars[s], true);
            }
        }

        /// <summary>
        /// Returns the first registry node whose name matches exactly, with case counting, or null
        /// when none does.
        /// </summary>
        public RegEntry GetRegEntryFromFile(string regNode)
        {
            foreach (RegEntry re in dataFile.RegNodes)
            {
                if (re.NodeName == regNode)
                    return re;
            }
            return null;
        }

        public string MainCUIXFile
        {
            get
            {
                // Builds the file name from the lowercased product ID, for example "ACAD" gives
                // "acad" plus the CUIX extension. m_productId must be non-null here.
                string mainCuixFile = m_productId.ToLower() + CustomizationSection.EXTENSION_OPC;
                return Migrator.FindFirstDefaultSupportFile(isAcad, mainCuixFile, m_regRootKey);
            }
        }

        public string CachedMainCUIXFile
        {
            get
            {
                // Same file name as MainCUIXFile, but resolved under the user data cache support
                // folder. An empty folder yields just the bare file name from Path.Combine.
                string mainCuixFile = m_productId.ToLower() + CustomizationSection.EXTENSION_OPC;
                MigUtil.GetUserDataCacheFolder(m_regRootKey);
                return Path.Combine(GetUserDataCacheSupportFolder(), mainCuixFile);
            }
        }

        /// <summary>
        /// Prefers the language-specific Support folder under the product's user data cache folder,
        /// then a Support folder directly under it. Returns string.Empty when the cache folder or
        /// both candidates are absent.
        /// </summary>
        public string GetUserDataCacheSupportFolder()
        {
            string ucProdFolder = MigUtil.GetUserDataCacheFolder(m_regRootKey);
            if (Directory.Exists(ucProdFolder))
            {
                string cachedSupportFolder = ucProdFolder + "\\" + m_languagefolder + "\\Support";
                if (Directory.Exists(cachedSupportFolder))
                    return cachedSupportFolder;
                else if (Directory.Exists(ucProdFolder + "\\Support\\"))
                    return ucProdFolder + "\\Support\\";
            }
            return string.Empty;
        }

        /// <summary>
        /// Each IsBefore check has the same shape: &amp;&amp; binds tighter than ||, so the result
        /// is true only when an ACAD product is below the release's ACAD number or an LT product is
        /// below its LT number. Any other product ID gives false. For example, ACAD 25.0 or LT 31.0
        /// is before Watt (25.1/32.0).
        /// </summary>
        public bool IsBeforeWatt()
        {
            if (isAcad && m_dVersion < Watt2026.ACADVer ||
                isLT && m_dVersion < Watt2026.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeVenn()
        {
            if (isAcad && m_dVersion < Venn2025.ACADVer ||
                isLT && m_dVersion < Venn2025.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeUrsa()
        {
            if (isAcad && m_dVersion < Ursa2024.ACADVer ||
                isLT && m_dVersion < Ursa2024.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeTuring()
        {
            if (isAcad && m_dVersion < Turing2023.ACADVer ||
                isLT && m_dVersion < Turing2023.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeSequoia()
        {
            if (isAcad && m_dVersion < Sequoia2022.ACADVer ||
                isLT && m_dVersion < Sequoia2022.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeRogue()
        {
            if (isAcad && m_dVersion < Rogue2021.ACADVer ||
                isLT && m_dVersion < Rogue2021.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeQubit()
        {
            if (isAcad && m_dVersion < Qubit2020.ACADVer ||
                isLT && m_dVersion < Qubit2020.LTVer)
                return true;
            return false;
        }

        public bool IsBeforePi()
        {
            if (isAcad && m_dVersion < Pi2019.ACADVer ||
                isLT && m_dVersion < Pi2019.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeOmega()
        {
            if (isAcad && m_dVersion < Omega2018.ACADVer ||
                isLT && m_dVersion < Omega2018.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeNautilus()
        {
            if (isAcad && m_dVersion < Nautilus2017.ACADVer ||
                isLT && m_dVersion < Nautilus2017.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeMaestro()
        {
            if (isAcad && m_dVersion < Maestro2016.ACADVer ||
                isLT && m_dVersion < Maestro2016.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeLongbow()
        {
            if (isAcad && m_dVersion < Longbow2015.ACADVer ||
                isLT && m_dVersion < Longbow2015.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeKeyStone()
        {
            if (isAcad && m_dVersion < Keystone2014.ACADVer ||
                isLT && m_dVersion < Keystone2014.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeJaws()
        {
            if (isAcad && m_dVersion < Jaws2013.ACADVer ||
                isLT && m_dVersion < Jaws2013.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeIronman()
        {
            if (isAcad && m_dVersion < Ironman2012.ACADVer ||
                isLT && m_dVersion < Ironman2012.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeHammer()
        {
            if (isAcad && m_dVersion < Hammer2011.ACADVer ||
                isLT && m_dVersion < Hammer2011.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeGator()
        {
            if (isAcad && m_dVersion < Gator2010.ACADVer ||
                isLT && m_dVersion < Gator2010.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeRaptor()
        {
            if (isAcad && m_dVersion < Raptor2009.ACADVer ||
                isLT && m_dVersion < Raptor2009.LTVer)
                return true;
            return false;
        }

        /// <summary>
        /// Unlike the IsBefore checks, this needs an exact match of 17.2 for ACAD or 14.0 for LT.
        /// </summary>
        public bool IsRaptor()
        {
            if (isAcad && m_dVersion == Raptor2009.ACADVer ||
                isLT && m_dVersion == Raptor2009.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeSpago()
        {
            if (isAcad && m_dVersion < Spago2008.ACADVer ||
                isLT && m_dVersion < Spago2008.LTVer)
                return true;
            return false;
        }

        public bool IsBeforePostRio()
        {
            if (isAcad && m_dVersion < PostRio2007.ACADVer ||
                isLT && m_dVersion < PostRio2007.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeRio()
        {
            if (isAcad && m_dVersion < Rio2006.ACADVer ||
                isLT && m_dVersion < Rio2006.LTVer)
                return true;
            return false;
        }

        public bool IsBeforeRedDeer()
        {
            if (isAcad && m_dVersion < RedDeer2004.ACADVer ||
                isLT && m_dVersion < RedDeer2004.LTVer)
                return true;
            return false;
        }

        /// <summary>
        /// Each Register call takes (ACAD version, LT version) for one release, and declaration
        /// order fixes the registration order. A new release needs a line here plus its own
        /// IsBefore method, and the Version property's fallback is the newest entry, Watt2026.
        /// </summary>
        private readonly static ACADVersionNumber RedDeer2004 = ACADVersionNumber.Register(16.0, 9.0);
        private readonly static ACADVersionNumber Rio2006 = ACADVersionNumber.Register(16.2, 11.0);
        private readonly static ACADVersionNumber PostRio2007 = ACADVersionNumber.Register(17.0, 12.0);
        private readonly static ACADVersionNumber Spago2008 = ACADVersionNumber.Register(17.1, 13.0);
        private readonly static ACADVersionNumber Raptor2009 = ACADVersionNumber.Register(17.2, 14.0);
        private readonly static ACADVersionNumber Gator2010 = ACADVersionNumber.Register(18.0, 15.0);
        private readonly static ACADVersionNumber Hammer2011 = ACADVersionNumber.Register(18.1, 16.0);
        private readonly static ACADVersionNumber Ironman2012 = ACADVersionNumber.Register(18.2, 17.0);
        private readonly static ACADVersionNumber Jaws2013 = ACADVersionNumber.Register(19.0, 18.0);
        private readonly static ACADVersionNumber Keystone2014 = ACADVersionNumber.Register(19.1, 20.0);
        private readonly static ACADVersionNumber Longbow2015 = ACADVersionNumber.Register(20.0, 21.0);
        private readonly static ACADVersionNumber Maestro2016 = ACADVersionNumber.Register(20.1, 22.0);
        private readonly static ACADVersionNumber Nautilus2017 = ACADVersionNumber.Register(21.0, 23.0);
        private readonly static ACADVersionNumber Omega2018 = ACADVersionNumber.Register(22.0, 24.0);
        private readonly static ACADVersionNumber Pi2019 = ACADVersionNumber.Register(23.0, 25.0);
        private readonly static ACADVersionNumber Qubit2020 = ACADVersionNumber.Register(23.1, 26.0);
        private readonly static ACADVersionNumber Rogue2021 = ACADVersionNumber.Register(24.0, 27.0);
        private readonly static ACADVersionNumber Sequoia2022 = ACADVersionNumber.Register(24.1, 28.0);
        private readonly static ACADVersionNumber Turing2023 = ACADVersionNumber.Register(24.2, 29.0);
        private readonly static ACADVersionNumber Ursa2024 = ACADVersionNumber.Register(24.3, 30.0);
        private readonly static ACADVersionNumber Venn2025 = ACADVersionNumber.Register(25.0, 31.0);
        private readonly static ACADVersionNumber Watt2026 = ACADVersionNumber.Register(25.1, 32.0);
    }
}
