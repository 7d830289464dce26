// Stand-in for the CAD system: the native module stand-in (stubs/ExportLayoutNative) reaches the drawing's system variables as native code does.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ExportLayoutNative")]
