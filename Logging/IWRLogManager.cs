/*
 * Hands out file loggers for the whole process through one lazily created manager. Every logger
 * writes timestamped lines to a file whose path is worked out again on each write from the program
 * folder and pProgrammname. Loggers from getLogger tag lines DEBUG and write to the default file.
 * Those from getErrorLogger tag them ERROR and write to the _Error file, whichever of the three
 * logging methods is called. getDefaultLogPath and getErrorLogPath report a path only once that
 * file exists.
 */
using System;
using System.IO;

namespace Logging
{
    /// <summary>
    /// The program-wide log manager: hands out loggers that append to the default log file
    /// (Log\&lt;program&gt;.log below the program folder) or to the error log file (&lt;program&gt;_Error.log).
    /// </summary>
    public class IWRLogManager
    {
        private static IWRLogManager instance;
        /// <summary>
        /// Guards both the creation of the instance and every write by any logger, so lines from
        /// concurrent threads in this process never interleave.
        /// </summary>
        private static readonly object sync = new object();

        public static string pProgrammname { get; set; }
        public static string pVersion { get; set; }
        public static string pKundenname { get; set; }
        public static string pKundenort { get; set; }
        public static string pHaendlername { get; set; }
        public static string pLicense { get; set; }

        protected IWRLogManager() { }

        public static IWRLogManager getInstance()
        {
            lock (sync)
            {
                // The instance is always the subclass, which is what lets
                // WELNOLINLogManager.getInstance cast the result.
                if (instance == null)
                    instance = new WELNOLINLogManager();
                return instance;
            }
        }

        /// <summary>
        /// The path is passed as a lambda, so a pProgrammname set after the logger was created
        /// still decides where later lines go.
        /// </summary>
        public ILogAbstract getLogger(Type type) => new FileLogger(type, "DEBUG", () => LogFile(""));

        public ILogAbstract getErrorLogger(Type type) => new FileLogger(type, "ERROR", () => LogFile("_Error"));

        /// <summary>Path of the default log file, or "" while it holds nothing.</summary>
        public string getDefaultLogPath(string name) => Existing(LogFile(name));

        /// <summary>Path of the error log file, or "" while it holds nothing.</summary>
        public string getErrorLogPath(string name) => Existing(LogFile(name + "_Error"));

        private static string Existing(string path) => File.Exists(path) ? path : "";

        private static string LogFile(string suffix)
        {
            string dir = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log");
            // An empty or null program name falls back to "Log": with pProgrammname "App" the
            // error file is Log\App_Error.log, without it Log\Log_Error.log.
            string program = string.IsNullOrEmpty(pProgrammname) ? "Log" : pProgrammname;
            return Path.Combine(dir, program + suffix + ".log");
        }

        private class FileLogger : ILogAbstract
        {
            private readonly string source;
            private readonly string level;
            private readonly Func<string> file;

            public FileLogger(Type type, string level, Func<string> file)
            {
                source = type == null ? "" : type.FullName;
                this.level = level;
                this.file = file;
            }

            public void DebugFormat(string format, params object[] args) => Write(SafeFormat(format, args));

            public void ErrorFormat(string format, params object[] args) => Write(SafeFormat(format, args));

            public void Error(object message, Exception exception) => Write(message + Environment.NewLine + exception);

            private static string SafeFormat(string format, object[] args)
            {
                // With no arguments the format comes back untouched, braces included; if the
                // placeholders don't match, e.g. "{0} {1}" with one argument "a", the line becomes
                // "{0} {1} a".
                try { return args == null || args.Length == 0 ? format : string.Format(format, args); }
                catch (FormatException) { return format + " " + string.Join(" ", args); }
            }

            private void Write(string text)
            {
                string path = file();
                lock (sync)
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(path));
                    // The file is opened and closed for each line, and sharing ReadWrite and
                    // Delete lets other readers or writers keep it open meanwhile.
                    using (var stream = new FileStream(path, FileMode.Append, FileAccess.Write, FileShare.ReadWrite | FileShare.Delete))
                    using (var writer = new StreamWriter(stream))
                        writer.Write(string.Format("{0:yyyy-MM-dd HH:mm:ss,fff} {1} {2} - {3}{4}",
                            DateTime.Now, level, source, text, Environment.NewLine));
                }
            }
        }
    }

    /// <summary>The same log manager under the name the newer callers use.</summary>
    public class WELNOLINLogManager : IWRLogManager
    {
        public new static WELNOLINLogManager getInstance() => (WELNOLINLogManager)IWRLogManager.getInstance();
    }
}
