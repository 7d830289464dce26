// Namespaces that the files import and that hold no type of this part.
namespace Autodesk.AutoCAD.CustomMigrator.CausticMigratorInfo { }
namespace Autodesk.AutoCAD.CustomMigrator.Log { }
namespace Autodesk.AutoCAD.CustomMigrator.Util { }
namespace AcMnuParser { }
