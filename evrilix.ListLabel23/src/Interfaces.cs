using System.Windows.Forms;

namespace evrilix.ListLabel23
{
	/// <summary>
	/// Signature of PreviewButtonState callback delegate.
	/// </summary>
	public delegate void ViewerButtonStateHandler(object sender, ViewerButtonStateEventArgs e);
}
