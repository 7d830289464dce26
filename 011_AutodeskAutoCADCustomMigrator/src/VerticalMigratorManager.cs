using System;
using System.IO;
using System.Windows.Forms;
using System.Reflection;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// A lazily created singleton that finds an optional product-specific add-on library and calls
    /// into it by reflection.
    /// </summary>
    public class VerticalMigratorManager
    {
        private const string VERTICAL_ADMIGRATOR_DLL     = "VerticalAdMigrator.dll";
        private static VerticalMigratorManager s_manager = null;

        private string VerticalDLLPath                      { get; set; }
        private Assembly VerticalAssembly                   { get; set; }
        public bool IsVerticalMigration                     { get; private set; }

        private VerticalMigratorManager()
        {
            ; // do nothing
        }

        private void Initialize()
        {
            // FRAF delivers the product specific file to a different location, check there first

            VerticalDLLPath = ProductSpecificFilePaths.Instance.GetProductSpecificFilePath(VERTICAL_ADMIGRATOR_DLL);

            // If we didn't find it or the FRAF location isn't set, look in the application directory

            if ( string.Compare(VerticalDLLPath, string.Empty, StringComparison.Ordinal) == 0 )
            {
                // We should have been called from the admigrator.exe, which is delivered to the application folder so check there next

                string curPath = Path.GetDirectoryName(Application.ExecutablePath);
                VerticalDLLPath = Path.Combine(curPath, VERTICAL_ADMIGRATOR_DLL);
            }

            // See if we found the one

            IsVerticalMigration = File.Exists(VerticalDLLPath);
        }

        public static VerticalMigratorManager GetManager()
        {
            // This is not synchronized, so it assumes GetManager is first called from a single
            // thread.
            if (null == s_manager)
            {
                s_manager = new VerticalMigratorManager();
                s_manager.Initialize();
            }
            return s_manager;
        }

        // Call one of the functions that are located in Vertical DLL.
        public bool CallVerticalMigration(string methodName, object[] parameters, out object returnVal)
        {
            bool methodCalled = false;
            returnVal = null;

            try
            {
                // If we don't have a reference to the assembly, load one
                if (null == VerticalAssembly)
                {
                    // If the load throws a SystemException, the catch below turns vertical
                    // migration off.
                    LoadVerticalAssembly();
                }

                // Iterate through all the assembly's types, and look for the type that
                // contains the methodName
                foreach (Type type in VerticalAssembly.GetTypes())
                {
                    // We always  name the Vertical AD Migration class the same thing, so verify
                    // we are talking to that type.
                    if (type.FullName == "VerticalAdMigrator.VertAdMigrator")
                    {
                        // NOTE: this assumes we have a default constructor
                        // We need to get an instance, because any non-static
                        // analysis methods are calling base class methods 
                        // (from CustomItemAnalyzer)
                        object instance = Activator.CreateInstance(type);
                        
                        // Iterate through the return type, invoke the method we're searching
                        // for if it exists.
                        foreach (MethodInfo method in type.GetMethods())
                        {
                            // Matching is by name only, so the first overload found is used and
                            // the argument count must match it.
                            if (method.Name == methodName)
                            {
                                returnVal = method.Invoke(instance, parameters);
                                methodCalled = true;
                                break;
                            }
                        }
                    }
                }
            }
            catch (SystemException)
            {
                // Once a call fails, the flag stays false for the rest of the run.
                IsVerticalMigration = false;
            }
            catch (TargetInvocationException)
            {
                IsVerticalMigration = false;
            }
            catch (TargetParameterCountException)
            {
                IsVerticalMigration = false;
            }
            catch (TargetException)
            {
                IsVerticalMigration = false;
            }

            return(methodCalled);
        } 

        public bool CallVerticalMigration(string methodName, object[] parameters)
        {
            object returnVal = null;
            return CallVerticalMigration(methodName, parameters, out returnVal);
        }

        private void LoadVerticalAssembly()
        {
            // Load the assembly
            VerticalAssembly = Assembly.LoadFrom(VerticalDLLPath);
        }

        //
        // This is called by the core engine whenever it determines a provided product is a Vertical
        // so that the appropriate ProfileStorageMigrator is created.
        //
        public ProfileStorageMigrator GetProfileStorageMigrator(IXmlLog logger, string srcRegRootKey,
                                                                string dstRegRootKey, string profileName)
        {
            object returnVal = null;
            object[] parameters = {logger, srcRegRootKey, dstRegRootKey, profileName};
            CallVerticalMigration ("GetProfileStorageMigrator", parameters, out returnVal);

            // Returns null if the method is missing, the call fails, or the result has some other
            // type.
            return returnVal as ProfileStorageMigrator;
        }
    }
}
