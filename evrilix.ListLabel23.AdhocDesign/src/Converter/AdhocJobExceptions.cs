namespace evrilix.ListLabel23.AdhocDesign.Converter
{
    using System;
    using System.Collections.Generic;
    using evrilix.ListLabel23.AdhocDesign.Properties;

    /// <summary>
    /// A job was canceled by the user or ran out of time.
    /// </summary>
    public class AdhocJobCanceledException : Exception
    {
        public AdhocJobCanceledException(string message)
            : base(message)
        {
        }
    }

    /// <summary>
    /// A job met errors in the project's expressions.
    /// </summary>
    public class AdhocExpressionErrorsException : Exception
    {
        public AdhocExpressionErrorsException(IReadOnlyCollection<string> expressionErrors)
            : base(Resources.Error_InvalidExpressions + Environment.NewLine + string.Join(Environment.NewLine, expressionErrors))
        {
            ExpressionErrors = expressionErrors;
        }

        public IReadOnlyCollection<string> ExpressionErrors { get; }
    }

    /// <summary>
    /// Hands an error of the worker thread to the caller; the original error is the inner exception.
    /// </summary>
    public class WrappedException : Exception
    {
        public WrappedException(Exception inner)
            : base(inner.Message, inner)
        {
        }
    }
}
