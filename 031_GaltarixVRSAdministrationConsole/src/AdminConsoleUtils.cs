using System;
using System.Text;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Windows.Forms;
using System.IO;

namespace Galtarix.VRS.Administration.Console
{
   /// <summary>
   /// This class encapsulates all constants
   /// </summary>
   static public class AdminConsoleUtils
   {
      // Constants
      /// <summary>
      /// The number of bytes in one gigabyte.
      /// </summary>
      public const int c_Gigabyte = 1000000000;

      /// <summary>
      /// Two new lines.
      /// </summary>
      public const string c_TwoLines = "\n\n";

      /// <summary>
      /// Local machine.
      /// </summary>
      public const string c_HKEY_LOCAL_MACHINE = "HKEY_LOCAL_MACHINE";

      /// <summary>
      /// Product Code.
      /// </summary>
      public const string c_Product_Code = "Product Code";

      /// <summary>
      /// Application path.
      /// </summary>
      public const string c_ApplicationPath = "ApplicationPath";

      /// <summary>
      /// Default.
      /// </summary>
      public const string c_Default = "Default";

      /// <summary>
      /// File access timeout.
      /// </summary>
      public const string c_FileAccessTimeout = "FileAccessTimeout";

      /// <summary>
      /// Program files(x86).
      /// </summary>
      public const string c_ProgramFilesX86 = "ProgramFiles(x86)";

      /// <summary>
      /// Windows.
      /// </summary>
      public const string c_Windows = "Windows";

      /// <summary>
      /// Scanner INI file name.
      /// </summary>
      public const string c_SetScanIni = "SetScan.ini";

      /// <summary>
      /// Subdirectory where Profiles reside.
      /// </summary>
      public const string c_BinProfiles = @"bin\Profiles";

      /// <summary>
      /// System process.
      /// </summary>
      public const string c_System = "System";

      /// <summary>
      /// Idle process.
      /// </summary>
      public const string c_Idle = "Idle";

      /// <summary>
      /// Idle process for VISTA.
      /// </summary>
      public const string c_IdleVista = "System Idle Process";

      /// <summary>
      /// Visual Studio process.
      /// </summary>
      public const string c_devenv = "devenv";

      /// <summary>
      /// D for Desktop.
      /// </summary>
      public const string c_LevelDesktop = "D";

      /// <summary>
      /// W for Workgroup.
      /// </summary>
      public const string c_LevelWorkgroup = "W";

      /// <summary>
      /// P for Production.
      /// </summary>
      public const string c_LevelProduction = "P";

      /// <summary>
      /// UserName name.
      /// </summary>
      public const string c_UserName = "UserName";

      /// <summary>
      /// Company name.
      /// </summary>
      public const string c_CompanyName = "CompanyName";

      /// <summary>
      /// Email address.
      /// </summary>
      public const string c_Email = "Email";

      /// <summary>
      /// Part Number.
      /// </summary>
      public const string c_PartNumber = "PartNumber";

      /// <summary>
      /// Serial Number.
      /// </summary>
      public const string c_SerialNumber = "SerialNumber";

      /// <summary>
      /// Product code.
      /// </summary>
      public const string c_ProductCode = "ProductCode";

      /// <summary>
      /// License code.
      /// </summary>
      public const string c_LicenseCode = "LicenseCode";

      /// <summary>
      /// Deactivation code.
      /// </summary>
      public const string c_DeactivationCode = "DeactivationCode";

      /// <summary>
      /// Activate.
      /// </summary>
      public const string c_clpActivate = "activate";

      /// <summary>
      /// Deactivate.
      /// </summary>
      public const string c_clpDeactivate = "deactivate";

      /// <summary>
      /// Scanner.
      /// </summary>
      public const string c_clpScanner = "scanner";

      /// <summary>
      /// Administration Console.
      /// </summary>
      public const string c_clpAdmin = "admin";

      /// <summary>
      /// Demo mode.
      /// </summary>
      public const string c_clpToggleDemo = "toggledemomode";

      /// <summary>
      /// Register.
      /// </summary>
      public const string c_clpRegister = "register";

      /// <summary>
      /// kC10.
      /// </summary>
      public const string c_clpCapture10 = "kc10";

      /// <summary>
      /// Add scanner.
      /// </summary>
      public const string c_clpAddScanner = "addscanner";

      /// <summary>
      /// The SHGetFolderPath will retrieve the special folder locations.
      /// </summary>
      /// <param name="hwndOwner">Window handle to be used to display UI requests.</param>
      /// <param name="nFolder">Specifies what folder is required via a particular CSIDL value.</param>
      /// <param name="hToken">Windows access token indicating a user (no access token = currently loged in user).</param>
      /// <param name="dwFlags">Specifies how the request will be handled (will return a default value for example).</param>
      /// <param name="lpszPath">Contains location of the requested folder on output.</param>
      /// <returns>Zero if the folder is found, nonzero if the folder is not found.</returns>
      [DllImport("shfolder.dll", CharSet = CharSet.Auto)]
      internal static extern int SHGetFolderPath(IntPtr hwndOwner, int nFolder, IntPtr hToken, int dwFlags, System.Text.StringBuilder lpszPath);

      /// <summary>
      /// Converts a scanner name to a filename to avoid file naming conflict between directory dividing char and actual scanner name containing the char.
      /// </summary>
      /// <param name="scannerName">Scanner name to convert.</param>
      /// <returns>Converted scanner name to filename.</returns>
      static public string ScannerNameToFileName(
        string scannerName)
      {
         // Only '/' is replaced; backslash and every other character pass through unchanged, so
         // "Model/A 2" becomes "Model%A 2". A '%' already in the name is kept, so "A/B" and "A%B"
         // give the same file name and the original name cannot be recovered from it. A null
         // scannerName throws NullReferenceException. The result is a new string and the argument
         // is left as it was.
         return scannerName.Replace('/', '%');
      }
   }
}
