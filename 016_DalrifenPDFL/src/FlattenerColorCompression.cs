namespace Dalrifen.PDFL {

public enum FlattenerColorCompression {

}

}
