namespace Galtarix.CondorCentral
{
    /// <summary>
    /// The settings of the scanner image engine, handed in by a program that embeds the console to
    /// show its profile manager. A console started from its own command line has none.
    /// </summary>
    public interface ICondorAll
    {
    }
}
