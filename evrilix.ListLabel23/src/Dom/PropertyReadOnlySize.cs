#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Type for retrieving read-only size information.
	/// </summary>
	public class PropertyReadOnlySize : DomItem
    {
        /// <summary>
        /// Shares the parent and handle of item. This type has no setters.
        /// </summary>
        internal PropertyReadOnlySize(DomItem item) : base(item.Parent, item.Handle) { }

		/// <summary>
		/// Returns the size set in DOM as a .NET size.
		/// 
		/// Throws an exception if the values aren't valid.
		/// </summary>
		/// <value>The size.</value>
		/// <exception cref="System.InvalidCastException" />
		public System.Drawing.Size Get()
		{
			try
			{
				// Both values must be plain integer strings. Null gives 0, and anything else
				// non-numeric throws FormatException.
				return new System.Drawing.Size(Convert.ToInt32(Horizontal), Convert.ToInt32(Vertical));
			}
			catch (System.InvalidCastException)
			{
				throw;
			}
		}

		public string Horizontal
		{
			get
			{
				return GetProperty("Horizontal");
			}
		}

		public string Vertical
		{
			get
			{
				return GetProperty("Vertical");
			}
		}
	}
}
