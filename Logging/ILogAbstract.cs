using System;

namespace Logging
{
    /// <summary>A logger handed out by the log manager; one per class.</summary>
    public interface ILogAbstract
    {
        void DebugFormat(string format, params object[] args);
        void ErrorFormat(string format, params object[] args);
        void Error(object message, Exception exception);
    }
}
