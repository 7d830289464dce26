using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Internal;
using static Autodesk.AutoCAD.Internal.Utils;

namespace Autodesk.AutoCAD.Interfere
{
    public class Commands
    {
        ///<summary>
        /// Constructor
        ///</summary>
        private Commands()
        {
        }

      /// <summary>
      /// Method of entering INTERFERE command
      /// </summary>
        [CommandMethod("InterfereCommand", "INTERFERE", "INTERFERE", CommandFlags.NoPaperSpace, "INTERFERE")]
        public static void DoIt()
        {
            // The application object is disposed when the command ends, even if conversion throws.
            using (InterfereApplication appUsingInterfere = new InterfereApplication())
            {
                // INTERFERE uses the dialog or the command line according to the editor's current
                // setting, while -INTERFERE always uses the command line.
                bool useCmdLine = Application.DocumentManager.MdiActiveDocument.Editor.UseCommandLineInterface;
                appUsingInterfere.InterfereCommand(useCmdLine);
            }
        }

      /// <summary>
      /// Method of entering -INTERFERE command
      /// </summary>
        [CommandMethod("InterfereCommand", "-INTERFERE", "-INTERFERE", CommandFlags.NoPaperSpace, "-INTERFERE")]
        public static void DashDoIt()
        {
            using (InterfereApplication appUsingInterfere = new InterfereApplication())
            {
                //Always true for -INTERFERE command
                appUsingInterfere.InterfereCommand(true); 
            }
        }
    }

    /// <summary>           
    /// Class to load interface during initialize and terminate interface during terminate.
    /// </summary>
    public class MyApplication : Autodesk.AutoCAD.Runtime.IExtensionApplication
    { 
        /// <summary>
        /// Method called when terminating interface
        /// </summary>
        public void Terminate()
        {
        }
        
        /// <summary>
        /// Method called when initializing interface
        /// </summary>
        public void Initialize()
        {
        }
    }

    /// <summary>
    /// Helper class deals with the conversion of a mesh object to a solid or surface
    /// </summary>
    internal class MeshConvertor
    {
        private bool bPrompted;
        private MeshConversionType decision;

        /// <summary>
        /// Constructor
        /// </summary>
        internal MeshConvertor() 
        {
        }

        /// <summary>
        /// Prompt  the user (if needed) to ask what type of conversion should happen.  Then convert the Mesh
        /// </summary>
        /// <param name="trans">The transaction wrapper to use</param>
        /// <param name="meshId">The Mesh object to possible convert</param>
        /// <returns>Returns the converted object.  Will throw an Exception if the user chooses cancel</returns>
        internal Entity PromptAndConvert(Transaction trans, ObjectId meshId)
        {
            // The dialog is shown at most once per MeshConvertor, so one answer applies to every
            // mesh converted through the same instance.
            if (!bPrompted)
            {
                bPrompted = true;
                // ask the user what they want to convert to
                decision = Utils.ShowMeshConversionTaskDialog();
            }

            // are they cancelling?
            if (MeshConversionType.Cancel == decision) 
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.UserBreak);
            }
            
            // None stops the conversion with NotApplicable instead of UserBreak, so callers can
            // tell it apart from a cancel.
            if (MeshConversionType.None == decision)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(ErrorStatus.NotApplicable);
            }

            // convert the mesh
            SubDMesh meshBefore = trans.GetObject(meshId, OpenMode.ForWrite) as SubDMesh;
            Entity newEnt;

            // Watertight meshes can become solids, others only surfaces. The same decision flag
            // sets the first argument in both calls: true when the user chose EnclosedSolid.
            if (meshBefore.Watertight)
            {
                newEnt = meshBefore.ConvertToSolid(MeshConversionType.EnclosedSolid == decision, true);
            }
            else
            {
                newEnt = meshBefore.ConvertToSurface(MeshConversionType.EnclosedSolid == decision, true);                
            }
            // The new entity is added to the database before the source mesh is erased. Both
            // changes go through the same transaction and are kept or rolled back together.
            Util.PostEntityToDb(trans, Util.curDb(), newEnt);
            meshBefore.Erase();

            return newEnt;
         }
    }
}
