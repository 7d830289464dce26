namespace Dalrifen.PDFL {

[global::System.Flags]
public enum DrawFlags {

}

}
