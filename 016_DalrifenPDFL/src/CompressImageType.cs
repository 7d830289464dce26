/*
 * Lists three image kinds, LineArt, Color and Mono, numbered 0 to 2.
 */
namespace Dalrifen.PDFL {

public enum CompressImageType {
  LineArt = 0,
  Color,
  Mono
}

}
