namespace Dalrifen.PDFL {

public enum Duplex {

}

}
