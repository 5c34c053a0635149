/*
 * Writes timestamped lines to one shared log file, opened for appending on first use. Each line is
 * tagged with the calling class and method, found by walking the stack past the WriteLine frames.
 * Lines are debug-only unless the caller says otherwise or ForceLogging is set on the current
 * thread. Debug-only lines reach the file only in DEBUG builds; other lines also go to Trace.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;
using System.Reflection;
using evrilix.CSharpScript.Utilities;

namespace evrilix.CSharpScript.Engine
{
    public static class Logger
    {
        private static readonly object _streamWriterLock = new object();
        private static readonly StreamWriter _fileWriter;

        /// <summary>
        /// Per thread, so forcing logging on one thread does not affect others.
        /// </summary>
        private static readonly ThreadLocal<bool> _forceLogging;
        public static bool ForceLogging
        {
            get { return _forceLogging.Value; }
            set { _forceLogging.Value = value; }
        }

        static Logger()
        {
            // FileShare.ReadWrite lets other processes open the same log while this writer holds
            // it.
            _fileWriter = new StreamWriter(new FileStream(Constants.LOGGER.LOGFILENAME, FileMode.Append, FileAccess.Write, FileShare.ReadWrite), Encoding.Unicode);

            _forceLogging = new ThreadLocal<bool>(() => false);
            ForceLogging = false;
        }

        public static void WriteLine(string line)
        {
            // With ForceLogging off, single-argument calls are debug-only; setting it makes them
            // appear in release builds.
            WriteLine(line, !ForceLogging);
        }

        public static void WriteLine(string line, bool debugOnly)
        {
            WriteLine(line, debugOnly, true);
        }

        private static void WriteLine(string line, bool debugOnly, bool withStackInformation)
        {
            string callerClassName = "<unknown>";
            string callerMethodName = "<unknown>";

            if (withStackInformation)
            {
                try
                {
                    StackTrace trace = new StackTrace();
                    int frameIndex = 0;
                    MethodBase callerMethodClass = trace.GetFrame(frameIndex).GetMethod();
                    // Skips every WriteLine overload frame so the tag names the real caller.
                    while (callerMethodClass.Name == "WriteLine")
                    {
                        frameIndex++;
                        callerMethodClass = trace.GetFrame(frameIndex).GetMethod();
                    }
                    callerMethodName = callerMethodClass.Name;
                    callerClassName = callerMethodClass.DeclaringType.Name;
                }
                catch (NullReferenceException ex)
                {
                    // Retried without stack information, so the failure cannot recurse.
                    WriteLine(string.Format("NullReferenceException while trying to get StackTrace:{0}{1}", Environment.NewLine, ex.ToString()), debugOnly, false);
                }
            }

            line = string.Format("{0} ({1} - Thread {2}): [ {3}.{4}() ] {5}", DateTime.Now.ToString("dd.MM.yyyy, HH:mm:ss"), Constants.LOGGER.PROCESSNAME, Thread.CurrentThread.ManagedThreadId, callerClassName, callerMethodName, line);
            // Debug-only lines are written in debug builds only.
            if (!debugOnly)
            {
                WriteDebugAndRelease(line);
            }
            else
            {
                WriteDebugOnly(line);
            }
        }

        private static void WriteToFile(string line)
        {
            lock (_streamWriterLock)
            {
                // Seeks to the end before each write, because another process sharing the file may
                // have appended since the last write.
                _fileWriter.BaseStream.Seek(0, SeekOrigin.End);
                _fileWriter.WriteLine(line);
                _fileWriter.Flush();
            }
        }

        /// <summary>
        /// The compiler drops calls to this method unless DEBUG is defined when this class is
        /// compiled.
        /// </summary>
        [Conditional("DEBUG")]
        private static void WriteDebugOnly(string line)
        {
            WriteToFile(line);
        }

        private static void WriteDebugAndRelease(string line)
        {
            Trace.WriteLine(line);
            WriteToFile(line);
        }
    }
}
