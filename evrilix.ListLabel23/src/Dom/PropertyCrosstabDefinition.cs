namespace evrilix.ListLabel23.Dom
{
    /// <summary>
    /// Representing a first level descendant of the setupdom, the crosstab object contains all description properties, 
    /// which are relevant for setting up the crosstab areas.
    /// </summary>
    public class PropertyCrosstabDefinition : DomItem
    {
        internal PropertyCrosstabDefinition(DomItem item) : base(item.Parent, item.Handle)
		{
    	}

        /// <summary>
        /// defines the summary types of all sub columns or sub rows respectively
        /// </summary>
		public string SubCellCount 
		{
			get
            {
                // Only LL_UnknownProperty_Exception is handled: reading gives an empty string and
                // writing does nothing.
                try
                {
                    return this.GetProperty("SubCellCount");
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
                    this.SetProperty("SubCellCount", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
		}
        /// <summary>
        /// gets the <see cref="PropertyCrosstabDimension"/>
        /// </summary>
        /// <value><see cref="PropertyCrosstabDimension"/> object</value>
		public PropertyCrosstabDimension Rows 			{ get { return new PropertyCrosstabDimension(this.GetObject("Rows", true)); } }
        /// <summary>
        /// gets the <see cref="PropertyCrosstabDimension"/>
        /// </summary>
        /// <value><see cref="PropertyCrosstabDimension"/> object</value>
		public PropertyCrosstabDimension Columns 		{ get { return new PropertyCrosstabDimension(this.GetObject("Columns", true)); } }
        /// <summary>
        /// gets the <see cref="PropertyCrosstabCells"/>
        /// </summary>
        /// <value><see cref="PropertyCrosstabCells"/> object</value>
        public PropertyCrosstabCells Cells 				{ get { return new PropertyCrosstabCells(this.GetObject("Cells", true)); } }

        /// <summary>
        /// gets the <see cref="PropertyFrame"/>
        /// </summary>
        /// <value><see cref="PropertyFrame"/> object</value>
        public PropertyFrame DefaultFrame				{ get { return new PropertyFrame(this.GetObject("DefaultFrame", true)); } }
        /// <summary>
        /// gets the <see cref="PropertyFontExt"/>
        /// </summary>
        /// <value><see cref="PropertyFontExt"/> object</value>
        public PropertyFontExt DefaultFont				{ get { return new PropertyFontExt(this.GetObject("DefaultFont", true)); } }
        /// <summary>
        /// gets the <see cref="PropertyFillingExt"/>
        /// </summary>
        /// <value><see cref="PropertyFillingExt"/> object</value>
        public PropertyFillingExt Filling				{ get { return new PropertyFillingExt(this.GetObject("Filling", true)); } }
		/// <summary>
		/// These three properties are raw pass-throughs, so an unknown property exception reaches
		/// the caller.
		/// </summary>
		public string LinkUrl							{ get {return GetProperty("LinkURL"); } set {SetProperty("LinkURL", value); }}
        public string MinHeight							{ get {return GetProperty("MinHeight"); } set {SetProperty("MinHeight", value); }}
        public string WrapPercentage					{ get {return GetProperty("WrapPercentage"); } set {SetProperty("WrapPercentage", value); }}
        /// <summary>
        /// determines whether the row heights (lines) are arranged in a manner to have all lines end on a common grid of rows
        /// </summary>
		public string HarmonicLineHeights
		{
			get
            {

                // An unknown property makes the getter return an empty string and the setter
                // silently do nothing.
                try
                {
                    return GetProperty("HarmonicLineHeights");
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
                    SetProperty("HarmonicLineHeights", value);
                }
                catch (LL_UnknownProperty_Exception)
                {
                }
            }
		}

        /// <summary>
        /// gets the <see cref="PropertyCrosstabColumnWrapping"/>
        /// </summary>
        /// <value><see cref="PropertyCrosstabColumnWrapping"/> object</value>
        public PropertyCrosstabColumnWrapping ColumnWrapping 	{ get { return new PropertyCrosstabColumnWrapping(this.GetObject("ColumnWrapping", true)); } }
        /// <summary>
        /// gets the <see cref="PropertyCrosstabWrapping"/>
        /// </summary>
        /// <value><see cref="PropertyCrosstabWrapping"/> object</value>
		public PropertyCrosstabWrapping RowWrapping 			{ get { return new PropertyCrosstabWrapping(this.GetObject("RowWrapping", true)); } }
        /// <summary>
        /// a crosstab's predefined schedules have parameters and include complete crosstab definitions. 
        /// Using such a scheme, a predefined crosstab table can be called with reference to the scheme by using this method. 
        /// Parts of designs can be re-used by specifying them with relative paths.
        /// </summary>
		public string DesignScheme
		   {
               get
                {
                    // An unknown property makes the getter return an empty string and the setter
                    // silently do nothing.
                    try
                    {
                        return this.GetProperty("DesignScheme");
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
                        this.SetProperty("DesignScheme", value);
                    }
                    catch (LL_UnknownProperty_Exception)
                    {
                    }
                }
           }
    }
}
