/*
 * Indexed access to the pie 3D value-axis entries of the wrapped object, each wrapped as a new
 * PropertyValueAxisPie3D.
 */
namespace evrilix.ListLabel23.Dom
{
	using System;

	internal class PropertyValueAxisPie3DArray : DomItem
	{
		internal PropertyValueAxisPie3DArray(DomItem item)
				: base(item.Parent, item.Handle) { }

		/// <summary>
		/// The Item (indexer) property
		/// </summary>
		public PropertyValueAxisPie3D this [int index] 
		{
			get 
			{
				try
				{
					// Only the upper bound is checked; for example, ItemCount 2 makes index 2
					// throw IndexOutOfRangeException, which the catch below does not handle.
					if (index > ItemCount-1)
						throw new IndexOutOfRangeException();
					return new PropertyValueAxisPie3D(base[index]);
				}
				catch (LL_UnknownProperty_Exception ) 
				{
					// Null is returned when the object reports an unknown property.
					return null;
				}
			}
		}
	}
}
