// Stand-in for RazorGenerator's precompiled view engine (not served here): finds the view classes of an assembly by their
// PageVirtualPath attribute and renders them as MVC Razor views, for view names given as full virtual paths.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Web.Mvc;
using System.Web.WebPages;

namespace RazorGenerator.Mvc
{
	public class PrecompiledMvcEngine : IViewEngine, IVirtualPathFactory
	{
		private readonly Dictionary<string, Type> _views;

		public PrecompiledMvcEngine(Assembly assembly)
		{
			_views = assembly.GetTypes().Where(t => typeof(WebPageRenderingBase).IsAssignableFrom(t))
				.Select(t => new { t, a = t.GetCustomAttribute<PageVirtualPathAttribute>() }).Where(x => x.a != null)
				.ToDictionary(x => x.a.VirtualPath, x => x.t, StringComparer.OrdinalIgnoreCase);
		}

		public bool Exists(string virtualPath) => _views.ContainsKey(virtualPath);

		public object CreateInstance(string virtualPath) => _views.TryGetValue(virtualPath, out var type) ? Activator.CreateInstance(type) : null;

		/// <summary>
		/// masterName and useCache are ignored, and view names are not expanded through location
		/// formats as RazorGenerator's engine does, so only full virtual paths of precompiled views
		/// are found.
		/// </summary>
		public ViewEngineResult FindView(ControllerContext controllerContext, string viewName, string masterName, bool useCache) =>
			FindPartialView(controllerContext, viewName, useCache);

		public ViewEngineResult FindPartialView(ControllerContext controllerContext, string partialViewName, bool useCache) =>
			Exists(partialViewName) ? new ViewEngineResult(new PrecompiledView(this, partialViewName), this) : new ViewEngineResult(new[] { partialViewName });

		public void ReleaseView(ControllerContext controllerContext, IView view) { }

		private sealed class PrecompiledView : IView
		{
			private readonly PrecompiledMvcEngine _engine;
			private readonly string _path;

			public PrecompiledView(PrecompiledMvcEngine engine, string path) { _engine = engine; _path = path; }

			public void Render(ViewContext viewContext, TextWriter writer)
			{
				var page = (WebViewPage)_engine.CreateInstance(_path);
				page.VirtualPath = _path;
				page.ViewContext = viewContext;
				page.ViewData = viewContext.ViewData;
				page.InitHelpers();
				page.ExecutePageHierarchy(new WebPageContext(viewContext.HttpContext, null, null), writer, null);
			}
		}
	}
}
