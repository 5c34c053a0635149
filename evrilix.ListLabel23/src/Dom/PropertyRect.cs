/*
 * Wraps a DOM rectangle item that shares its parent and handle and stores Left, Top, Width and
 * Height as strings through SetProperty. The Set overloads write all four values, and Get reads
 * them back into a System.Drawing.Rectangle, converting each one through GetEvaluatedPosition.
 */
#pragma warning disable 1591

using System;

namespace evrilix.ListLabel23.Dom
{
	/// <summary>
	/// Retrieves rectangle information.
	/// </summary>
	public class PropertyRect : DomItem
	{
        internal PropertyRect(DomItem item) : base(item.Parent, item.Handle) { }

		public void Set(System.Drawing.Rectangle rect)
		{
			Left = rect.Left.ToString();
			Top = rect.Top.ToString();
			Width = rect.Width.ToString();
			Height = rect.Height.ToString();
		}

		public void Set(int left, int top, int width, int height)
		{
			Left = left.ToString();
			Top = top.ToString();
			Width = width.ToString();
			Height = height.ToString();
		}

		/// <summary>
		/// Strings are stored as given, so expressions can be written here and are resolved later
		/// by Get.
		/// </summary>
		public void Set(string left, string top, string width, string height)
		{
			Left = left;
			Top = top;
			Width = width;
			Height = height;
		}

        /// <summary>
        /// A plain integer string such as "1200" returns 1200 directly. Any other text raises
        /// FormatException, is evaluated by the parent, converted to double, and passed with
        /// Parent.Unit to CoordinateHelper.SCMFromPosition.
        /// </summary>
        private int GetEvaluatedPosition(string position)
        {
            try
            {
                return Convert.ToInt32(position);
            }
            catch (FormatException)
            {
                return CoordinateHelper.SCMFromPosition(Convert.ToDouble(Parent.EvaluateExpression(position, true)), Parent.Unit);
            }
        }

		/// <summary>
		/// Returns the rect set in DOM as a .NET rect. 
		/// 
		/// Throws an Exception if values aren't valid.
		/// </summary>
		/// <exception cref="System.InvalidCastException" />
        public System.Drawing.Rectangle Get()
		{
			try
			{
				// Arguments are evaluated left to right, so a failure on Top stops evaluation
				// before Width and Height.
				return new System.Drawing.Rectangle(GetEvaluatedPosition(Left),
				GetEvaluatedPosition(Top),
				GetEvaluatedPosition(Width),
				GetEvaluatedPosition(Height));
			}
			catch (System.InvalidCastException)
			{
				throw;
			}
		}

		/// <summary>
		/// Left Position
		/// </summary>
		public string Left
		{
			get
			{
				return GetProperty("Left");
			}
			set
			{
				SetProperty("Left", value);
			}
		}

		/// <summary>
		/// Top Position
		/// </summary>
		public string Top
		{
			get
			{
				return GetProperty("Top");
			}
			set
			{
				SetProperty("Top", value);
			}
		}


		/// <summary>
		/// Width
		/// </summary>
		public string Width
		{
			get
			{
				return GetProperty("Width");
			}
			set
			{
				SetProperty("Width", value);
			}
		}


		/// <summary>
		/// Height
		/// </summary>
		public string Height
		{
			get
			{
				return GetProperty("Height");
			}
			set
			{
				SetProperty("Height", value);
			}
		}
	}
}
