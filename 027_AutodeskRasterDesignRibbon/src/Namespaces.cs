// Namespaces of the raster add-on that the files import and that hold nothing these items use.
namespace Autodesk.RasterDesign.Constants { }
namespace Autodesk.RasterDesign.UI.Menus { }
namespace Autodesk.RasterDesign.VectorTools { }
namespace Autodesk.RasterDesign.WidthControls { }
namespace Autodesk.RasterDesign.AeciComboBox { }
