/*
 * Exception types for scanner drivers, all rooted in ScannerException, so one catch of
 * ScannerException handles each of them.
 */
using System;

namespace ScannerInterface
{
    /// <summary>
    /// Derives from ApplicationException, so handlers catching that type also catch these.
    /// </summary>
    public class ScannerException : ApplicationException
    {
        public ScannerException(string message) : base(message) { }
        public ScannerException(string message, Exception inner) : base(message, inner) { }
    }

    public class WrongParameterException : ScannerException
    {
        public WrongParameterException(string message) : base(message) { }
    }

    public class EmptyParameterException : ScannerException
    {
        public EmptyParameterException(string message) : base(message) { }
        public EmptyParameterException(string message, Exception inner) : base(message, inner) { }
    }

    /// <summary>
    /// Can only be built with an inner exception.
    /// </summary>
    public class PortNotFoundException : ScannerException
    {
        public PortNotFoundException(string message, Exception inner) : base(message, inner) { }
    }
}
