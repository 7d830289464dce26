/*
 * Orders log severities upward from Debug at 0, with None last.
 */
using System;

namespace Galtarix.VRS.Administration.Console.Tools
{
    public enum LogLevel
    {
        Debug = 0,
        Information,
        Warning,
        Error,
        Fatal,
        None
    }
}
