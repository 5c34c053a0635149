/*
 * Wraps an auto-fill settings node, as returned by a crosstab group label cell's AutoFill
 * property, and exposes five string settings by name. Each accessor guards its GetProperty or
 * SetProperty call against LL_UnknownProperty_Exception. When that exception is raised, a read
 * yields string.Empty and a write is silently dropped, while any other exception still propagates.
 */
namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// auto-fill label configuration 
    /// </summary>
    public class PropertyAutoFill : DomItem
    {
        /// <summary>
        /// Reuses the given item's parent and handle, so this wrapper addresses the same node.
        /// </summary>
        internal PropertyAutoFill(DomItem item) : base(item.Parent, item.Handle)
        {
        }

        /// <summary>
        /// gets the filling content formula
        /// </summary>
        public string Content
        {
            get
            {
                try
                {
                    return this.GetProperty("Content");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    // Callers cannot tell an unknown property from a stored empty value, since
                    // both read as string.Empty.
                    return string.Empty;
                }
            }

            set
            {
                try
                {
                    // If the key is unknown, the value is discarded without notice.
                    this.SetProperty("Content", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// gets the end value of the label sequence
        /// </summary>
        public string EndValue
        {
            get
            {
                try
                {
                    return this.GetProperty("EndValue");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }

            set
            {
                try
                {
                    // The value is handed on as text with no parsing or range check here, so "10"
                    // and "ten" are both passed through unchanged.
                    this.SetProperty("EndValue", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// gets the increment value of the label sequence
        /// </summary>
        public string Increment
        {
            get
            {
                try
                {
                    // Returned exactly as stored; any conversion to a number is left to the
                    // caller.
                    return this.GetProperty("Increment");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }

            set
            {
                try
                {
                    this.SetProperty("Increment", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// gets the label formula
        /// </summary>
        public string Label
        {
            get
            {
                try
                {
                    return this.GetProperty("Label");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }

            set
            {
                try
                {
                    // Guarded like the other four properties, so a write to an unsupported key
                    // raises nothing and leaves no trace.
                    this.SetProperty("Label", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// gets the start value of the label sequence
        /// </summary>
        public string StartValue
        {
            get
            {
                try
                {
                    // Read independently of EndValue and Increment; this wrapper performs no
                    // consistency check, such as StartValue not exceeding EndValue.
                    return this.GetProperty("StartValue");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }

            set
            {
                try
                {
                    this.SetProperty("StartValue", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }
    }
}
