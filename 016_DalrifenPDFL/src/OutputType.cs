/*
 * Declares OutputType as an enum with no named members.
 */
namespace Dalrifen.PDFL {

public enum OutputType {

}

}
