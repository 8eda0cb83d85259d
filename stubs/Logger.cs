// Stand-in for the maker's NorthernApex.Logger library, which no registry serves: only the members
// this project calls, written from their callers.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;

namespace NorthernApex.Logger
{
    /// <summary>From the most to the least severe.</summary>
    public enum LogLevel { Error, Warning, Trace }

    /// <summary>Appends the messages up to its level to &lt;program&gt;.log beside the program.</summary>
    public class FileLogger
    {
        public LogLevel Level { get; }
        public string FileName { get; }

        public FileLogger(LogLevel Level)
        {
            this.Level = Level;
            string name = (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Name;
            FileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name + ".log");
            File.AppendAllText(FileName, "");
        }

        public void Write(LogLevel Level, string Message)
        {
            lock (this)
                File.AppendAllText(FileName, $"{DateTime.Now:yyyy-MM-dd HH:mm:ss.fff} {Level}: {Message}{Environment.NewLine}");
        }
    }

    public static class AppLogger
    {
        private static readonly List<FileLogger> Loggers = new List<FileLogger>();

        public static void Add(FileLogger Logger) { lock (Loggers) Loggers.Add(Logger); }
        public static void Clear() { lock (Loggers) Loggers.Clear(); }

        /// <summary>Goes to each logger whose level admits it.</summary>
        public static void LogMsg(LogLevel Level, string Format, params object[] Args) => Log(Level, false, Format, Args);

        /// <summary>Goes to every logger, whatever its level.</summary>
        public static void LogMsgUncond(LogLevel Level, string Format, params object[] Args) => Log(Level, true, Format, Args);

        private static void Log(LogLevel Level, bool Always, string Format, object[] Args)
        {
            string message = Args == null || Args.Length == 0 ? Format : string.Format(Format, Args);
            lock (Loggers)
                foreach (FileLogger logger in Loggers)
                    if (Always || Level <= logger.Level)
                        logger.Write(Level, message);
        }
    }
}
