/*
 * Exception type with no members of its own. It can be serialized through the protected
 * SerializationInfo constructor.
 */
using System;
using System.Runtime.Serialization;

namespace ModuleSupport
{
    [Serializable]
    internal class OpenMPWithMultipleAppdomainsException : Exception
    {
        /// <summary>
        /// The runtime calls this constructor to rebuild the exception when it is deserialized.
        /// </summary>
        protected OpenMPWithMultipleAppdomainsException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
        public OpenMPWithMultipleAppdomainsException()
        {
        }
    }
}
