namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// maximum entry count configuration
    /// </summary>
    public class PropertyMaxEntryCount : DomItem
    {
        internal PropertyMaxEntryCount(DomItem item) : base(item.Parent, item.Handle)
        {
        }

        /// <summary>
        /// use this property to state the desired number of sorted entries. The other entries will be summarized 
        /// in the "other values" (or "sonstigen Werten") category.
        /// </summary>
        public string MaxEntries
        {
            get
            {
                // When the property is unknown, the getter returns an empty string.
                try
                {
                    return this.GetProperty("MaxEntries");
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return string.Empty;
                }
            }

            set
            {
                // A write to an unknown property is ignored silently.
                try
                {
                    this.SetProperty("MaxEntries", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// to specify a custom label for the "other values" row use this property. By default, this row is labelled with "Other" (or "Sonstige", respectively).
        /// </summary>
        public string Label
        {
            get
            {
                // The getter returns an empty string when the property is unknown, and the setter
                // does nothing.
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
                    this.SetProperty("Label", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

        /// <summary>
        /// the "other values" row containing the overall summary of all summarized values or sub group lines can be suppressed by specifying WithOthers="0".
        /// </summary>
        public string WithOthers
        {
            get
            {
                // The value is a raw string; the summary above describes "0" as suppressing the
                // row.
                try
                {
                    return this.GetProperty("WithOthers");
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
                    this.SetProperty("WithOthers", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
        }

       /// <summary>
       /// Unlike the other properties in this class, this one catches nothing, so an unknown
       /// property exception reaches the caller.
       /// </summary>
       public string MinimumPercentage
        {
            get { return this.GetProperty("MinimumPercentage"); }
            set { this.SetProperty("MinimumPercentage", value); }
        }

    }
}
