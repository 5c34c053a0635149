/*
 * Wraps a crosstab cell node with the settings shared by content, group label and sum label cells.
 * String properties pass straight to GetProperty and SetProperty, object properties build a new
 * wrapper from GetObject on every read, and only the conditional formatter collection is cached.
 */
namespace evrilix.ListLabel23.Dom
{
    using System;

    /// <summary>
    /// Representing a descendant of the setupdom, the crosstab cell base class object contains all properties, 
    /// which are shared by content cells and highlight cells.
    /// </summary>
    public class CrosstabCellBase : DomItem
	{
		/// <summary>
		/// Reuses the given item's parent and handle, so both wrappers address the same node.
		/// </summary>
		internal CrosstabCellBase(DomItem item) : base(item.Parent, item.Handle)
		{
		}

		// members corresponding to properties
		public PropertyAlignmentHorizontal AlignmentHorizontal { get { return new PropertyAlignmentHorizontal(this.GetObject("AlignmentHorizontal", true)); } }
		/// <summary>
		/// These accessors catch nothing, so an LL_UnknownProperty_Exception reaches the caller,
		/// unlike the guarded properties of the derived cells.
		/// </summary>
		public string AlignmentVertical			{ get {return GetProperty("AlignmentVertical"); } set {SetProperty("AlignmentVertical", value); }}
		public string Direction					{ get {return GetProperty("Direction"); } set {SetProperty("Direction", value); }}
		public PropertyFillingExt Filling	{ get { return new PropertyFillingExt(this.GetObject("Filling", true)); } }
		public PropertyFontExt Font			{ get { return new PropertyFontExt(this.GetObject("Font", true)); } }
		public string Formula					{ get {return GetProperty("Formula"); } set {SetProperty("Formula", value); }}
		public PropertyFrameExt Frame			{ get { return new PropertyFrameExt(this.GetObject("Frame", true)); } }
		/// <summary>
		/// The stored key is spelled "LinkURL", not "LinkUrl".
		/// </summary>
		public string LinkUrl 					{ get {return GetProperty("LinkURL"); } set {SetProperty("LinkURL", value); }}
		public PropertyOutputFormatterBase OutputFormatter	{ get {return Dom.Helper.SafeFormatterCast(new PropertyOutputFormatterBase(this.GetObject("OutputFormatter", true)));} }
        public string MaxCellWidth	 			{ get {return GetProperty("MaxCellWidth"); } set {SetProperty("MaxCellWidth", value); }}
		public string MinHeight	 				{ get {return GetProperty("MinHeight"); } set {SetProperty("MinHeight", value); }}
		public string MinWidth	 				{ get {return GetProperty("MinWidth"); } set {SetProperty("MinWidth", value); }}
		
		private CollectionConditionalFormatterItems _conditionalFormatter;
        /// <summary>
        /// returns set of statements that are stored within a description
        /// </summary>
        /// <value>a <see cref="CollectionConditionalFormatterItems"/> object</value>
        public CollectionConditionalFormatterItems ConditionalFormatter
        {
            get 
            {
				// Checked before the cache, so a zero handle yields null even once the collection
				// exists.
				if (domHandle == IntPtr.Zero) 
					return null;

				if (_conditionalFormatter == null)
				{
                    _conditionalFormatter = new CollectionConditionalFormatterItems(this.GetObject("ConditionalFormatter", true));
                    // Fills the list once, one item per node entry; for example, an ItemCount of 3
                    // allows indices 0 to 2, and later reads never refill it.
                    _conditionalFormatter.InitializeList();
				}
                return _conditionalFormatter;
            }
        }
    }
}
