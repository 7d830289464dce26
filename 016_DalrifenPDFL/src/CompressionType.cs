/*
 * Names three compression kinds, JBIG2, JPEG and JPEG2000, numbered 0 to 2.
 */
namespace Dalrifen.PDFL {

public enum CompressionType {
  JBIG2 = 0,
  JPEG,
  JPEG2000
}

}
