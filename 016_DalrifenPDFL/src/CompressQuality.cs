/*
 * Orders seven quality levels, numbered 0 (CompressOptimized) through 6 (CompressLossless).
 */
namespace Dalrifen.PDFL {

public enum CompressQuality {
  CompressOptimized = 0,
  CompressMinimum,
  CompressLow,
  CompressMedium,
  CompressHigh,
  CompressMaximum,
  CompressLossless
}

}
