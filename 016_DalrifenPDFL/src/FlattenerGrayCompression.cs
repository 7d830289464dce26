namespace Dalrifen.PDFL {

public enum FlattenerGrayCompression {

}

}
