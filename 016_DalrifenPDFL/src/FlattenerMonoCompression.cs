namespace Dalrifen.PDFL {

public enum FlattenerMonoCompression {

}

}
