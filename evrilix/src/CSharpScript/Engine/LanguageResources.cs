using System;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Texts shown to the user by the engine.
    /// </summary>
    internal static class LanguageResources
    {
        internal static readonly string GenericScriptError = "The C# script could not be executed. See the log file for details.";
        internal static readonly string Line = "line";
        internal static readonly string OriginalScript = "in the original script";
    }

    /// <summary>
    /// An exception whose message is shown to the user as it is.
    /// </summary>
    [Serializable]
    public class UserDisplayableException : Exception
    {
        public UserDisplayableException(string message) : base(message) { }

        protected UserDisplayableException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }
    }
}
