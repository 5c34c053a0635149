using System.Collections.Generic;
using evrilix.ListLabel23.Web.WebDesigner.Server;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	/// <summary>
	/// What the designer client is started with: the URL of the session's configuration, authentication, cookies and language.
	/// </summary>
	public class WebDesignerLaunchInfo
	{
		public string GetConfigFileUrl { get; set; }
		public WebDesignerAuthenticationModes AuthMode { get; set; }
		public List<LaunchCookie> CookiesToSet { get; set; }
		public int Language { get; set; }

		/// <summary>A cookie the client sends to the server of the configuration URL.</summary>
		public class LaunchCookie
		{
			public string CookieName { get; set; }
			public string CookieValue { get; set; }
			public string CookiePath { get; set; }
		}
	}
}

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	/// <summary>
	/// Properties of the server's component that the designer client takes over: its translation dictionaries, each by
	/// LCID and item name.
	/// </summary>
	public class ListLabelProperties
	{
		public TranslationDictionaries Dictionaries { get; set; }

		public class TranslationDictionaries
		{
			public Dictionary<int, Dictionary<string, string>> Identifiers { get; set; }
			public Dictionary<int, Dictionary<string, string>> Relations { get; set; }
			public Dictionary<int, Dictionary<string, string>> SortOrders { get; set; }
			public Dictionary<int, Dictionary<string, string>> StaticTexts { get; set; }
			public Dictionary<int, Dictionary<string, string>> Tables { get; set; }
		}
	}
}
