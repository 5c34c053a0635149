// Stand-in for System.Web.Optimization (its package is not served here): the global bundle table and bundles that list the
// files they join, as far as the ad-hoc designer's bundle registration and static file serving use them.
using System;
using System.Collections.Generic;
using System.Linq;

namespace System.Web.Optimization
{
	public static class BundleTable
	{
		public static BundleCollection Bundles { get; } = new BundleCollection();

		/// <summary>Switched off by the designer's debug mode.</summary>
		public static bool EnableOptimizations { get; set; } = true;
	}

	public class BundleCollection
	{
		private readonly List<Bundle> _bundles = new List<Bundle>();

		public void Add(Bundle bundle) => _bundles.Add(bundle);

		public Bundle GetBundleFor(string bundleVirtualPath) => _bundles.FirstOrDefault(b => string.Equals(b.Path, bundleVirtualPath, StringComparison.OrdinalIgnoreCase));
	}

	public class Bundle
	{
		public Bundle(string virtualPath) { Path = virtualPath; }

		public string Path { get; }

		/// <summary>The files joined by this bundle, in the order they were included.</summary>
		public IList<string> IncludedVirtualPaths { get; } = new List<string>();

		public Bundle Include(params string[] virtualPaths)
		{
			foreach (var path in virtualPaths) IncludedVirtualPaths.Add(path);
			return this;
		}
	}

	public class StyleBundle : Bundle
	{
		public StyleBundle(string virtualPath) : base(virtualPath) { }
	}
}
