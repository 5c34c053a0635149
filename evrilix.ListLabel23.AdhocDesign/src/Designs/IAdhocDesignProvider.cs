/*
 * Contract for a registry of design factories keyed by project type, where each factory builds a
 * design for a paper size and callers fetch designs by type, name and size.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

namespace evrilix.ListLabel23.AdhocDesign.Designs
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public interface IAdhocDesignProvider
	{
		void RegisterDesignFactory(string projectType, Func<Size, IAdhocDesign> factory);

		T CreateDesignInstance<T>(string projectType, string designName, Size paperSize) where T : IAdhocDesign;

		IEnumerable<string> GetKnownDesigns(string projectTypeCode);
	}
}
