namespace Dalrifen.PDFL {

public enum EncryptionType {

}

}
