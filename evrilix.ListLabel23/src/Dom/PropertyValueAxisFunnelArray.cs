namespace evrilix.ListLabel23.Dom
{
	using System;

	/// <summary>
	/// Summary description for PropertyValueAxisFunnelArray.
	/// </summary>
	internal class PropertyValueAxisFunnelArray : DomItem
	{
		internal PropertyValueAxisFunnelArray(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// The Item (indexer) property
		/// </summary>
		public PropertyValueAxisFunnel this [int index] 
		{
			get 
			{
				try
				{
					// An index at or beyond ItemCount throws IndexOutOfRangeException. An unknown
					// property returns null rather than an entry.
					if (index > ItemCount-1)
						throw new IndexOutOfRangeException();
					return new PropertyValueAxisFunnel(base[index]);
				}
				catch (LL_UnknownProperty_Exception ) 
				{
					return null;
				}
			}
		}
	}
}
