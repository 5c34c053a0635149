#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Type for retrieving size information.
	/// </summary>
	public class PropertySize : DomItem
    {
        internal PropertySize(DomItem item) : base(item.Parent, item.Handle) { }

        /// <summary>
        /// Horizontal receives the width and Vertical the height, stored as decimal strings.
        /// </summary>
        public void Set(System.Drawing.Size size)
		{
			Horizontal = size.Width.ToString();
			Vertical = size.Height.ToString();
		}
		public void Set(int width, int height)
		{
			Horizontal = width.ToString();
			Vertical = height.ToString();
		}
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
				// Unlike PropertyRect, values are not evaluated as expressions. Null gives 0,
				// non-numeric text throws FormatException, and values outside int range throw
				// OverflowException.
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
			set
			{
				SetProperty("Horizontal", value);
			}
		}

		public string Vertical
		{
			get
			{
				return GetProperty("Vertical");
			}
			set
			{
				SetProperty("Vertical", value);
			}
		}
	}
}
