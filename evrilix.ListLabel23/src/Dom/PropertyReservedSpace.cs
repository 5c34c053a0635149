namespace evrilix.ListLabel23.Dom
{
	public class PropertyReservedSpace : DomItem
	{
		internal PropertyReservedSpace(DomItem item)
				: base(item.Parent, item.Handle) { }

		/// <summary>
		/// Set the left, top , right and bottom edge of the ReservedSpace (in twips)
		/// </summary>
		/// <param name="left">Left Coordinate (in twips) </param>
		/// <param name="top">Top Coordinate (in twips) </param>
		/// <param name="right">Right Coordinate (in twips) </param>
		/// <param name="bottom">Bottom Coordinate (in twips) </param>
		public void Set(int left, int top, int right, int bottom)
		{
			// The four edges are written one at a time in this order. int.ToString() gives plain
			// decimal text, so 1440 twips (one inch) becomes "1440".
			Left   = left.ToString();
			Top    = top.ToString();
			Right  = right.ToString();
			Bottom = bottom.ToString();
		}

		/// <summary>
		/// The getters return whatever text the layout holds.
		/// </summary>
		public string Left
		{
			set {SetProperty("Left", value);}
			get {return GetProperty("Left");}
		}

		public string Top
		{
			set {SetProperty("Top", value);}
			get {return GetProperty("Top");}
		}

		public string Right
		{
			set {SetProperty("Right", value);}
			get {return GetProperty("Right");}
		}

		public string Bottom
		{
			set {SetProperty("Bottom", value);}
			get {return GetProperty("Bottom");}
		}
	}
}
