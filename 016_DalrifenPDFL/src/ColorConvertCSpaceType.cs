/*
 * Declares a public int-backed enumeration in the Dalrifen.PDFL namespace.
 */
namespace Dalrifen.PDFL {

public enum ColorConvertCSpaceType {

}

}
