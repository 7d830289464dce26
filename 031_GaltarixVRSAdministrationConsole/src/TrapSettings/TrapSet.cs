namespace Galtarix.TrapSettings
{
    /// <summary>
    /// The exception (trap) settings of the scanner image engine, handed in by a program that
    /// embeds the console to show its exceptions panel. A console started from its own command
    /// line has none.
    /// </summary>
    public class TrapSet
    {
    }
}
