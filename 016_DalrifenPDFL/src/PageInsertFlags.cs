/*
 * Page insertion flags, where All = -1 sets every bit.
 */
namespace Dalrifen.PDFL {

[global::System.Flags]
public enum PageInsertFlags {
  All = -1
}

}
