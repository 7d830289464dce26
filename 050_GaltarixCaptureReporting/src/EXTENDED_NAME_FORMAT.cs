/*
 * Matches the numbering of the Win32 EXTENDED_NAME_FORMAT enumeration, including its gaps at 4, 5
 * and 11.
 */
namespace Galtarix.Capture.Reporting
{
  internal enum EXTENDED_NAME_FORMAT
  {
    NameUnknown = 0,
    NameFullyQualifiedDN = 1,
    NameSamCompatible = 2,
    NameDisplay = 3,
    NameUniqueId = 6,
    NameCanonical = 7,
    NameUserPrincipal = 8,
    NameCanonicalEx = 9,
    NameServicePrincipal = 10,
    NameDnsDomain = 12
  } ;
}
