/*
 * Declares an enum with no named members, so its values come only from casts.
 */
namespace Dalrifen.PDFL {

public enum CollectionViewType {

}

}
