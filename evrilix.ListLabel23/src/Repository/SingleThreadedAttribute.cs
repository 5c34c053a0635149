using System;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// Provides control of apartment state of threads created internally by the list &amp; label DCOM interop.
    /// </summary>
    /// <remarks>
    /// <para>This attribute should be considered immutable. Setting properties of this
    /// instance after its creation will not affect list &amp; label's behaviors.</para>
    /// </remarks>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false)]
    public sealed class SingleThreadedAttribute : Attribute
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="SingleThreadedAttribute"/> class.
        /// </summary>
        public SingleThreadedAttribute()
        {

        }
    }
}
