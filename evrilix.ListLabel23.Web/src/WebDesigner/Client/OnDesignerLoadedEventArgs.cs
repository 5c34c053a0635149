/*
 * Carries no data; WebDesignerClient raises OnDesignerLoaded with it when the designer reports a
 * loaded project.
 */
namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	using System;
	using System.ComponentModel;

	[Browsable(false)]
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class OnDesignerLoadedEventArgs : EventArgs
	{
		public OnDesignerLoadedEventArgs()
			: base()
		{
        }
	}
}
