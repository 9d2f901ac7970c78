/*
 * Where these messages land depends on the listeners registered with Trace. The calls compile only
 * when TRACE is defined, which default .NET project builds do.
 */
using System;
using System.Diagnostics;

namespace CYNENOR.LiveBid.Core
{
    /// <summary>
    /// Writes the LiveBid module's log through System.Diagnostics.Trace; the second argument,
    /// where given, is the category.
    /// </summary>
    public static class LogUtil
    {
        public static void LogError(Exception ex)
        {
            // ex.ToString() keeps the exception type, message, stack trace and inner exceptions,
            // not only Message.
            Trace.TraceError(ex.ToString());
        }

        public static void LogError(string message)
        {
            Trace.TraceError(message);
        }

        public static void LogError(string message, string category)
        {
            // For example, LogError("timeout", "Irc") writes "Irc: timeout".
            Trace.TraceError(category + ": " + message);
        }

        public static void LogInfo(string message, string category)
        {
            Trace.TraceInformation(category + ": " + message);
        }

        public static void LogWarning(string message)
        {
            Trace.TraceWarning(message);
        }

        public static void LogWarning(string message, string category)
        {
            Trace.TraceWarning(category + ": " + message);
        }
    }
}
