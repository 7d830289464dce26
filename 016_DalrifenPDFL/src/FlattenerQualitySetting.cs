namespace Dalrifen.PDFL {

public enum FlattenerQualitySetting {

}

}
