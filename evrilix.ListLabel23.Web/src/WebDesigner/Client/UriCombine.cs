namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
	using System;
	using System.Text;
    using System.Web;

    /// <summary>
    ///  Provides method for combining URIs
    /// </summary>
    internal static class UriCombine
	{
		/// <summary>
		/// Combine the input parameters as paths/urls
		/// </summary>
		/// <param name="parts">relative or absolute uris to combine together in that order</param>
		/// <returns>the combined uri</returns>
		public static string Combine(params string[] parts)
		{
            // A null or empty argument list yields an empty string rather than throwing.
            if (parts == null || parts.Length == 0)
            {
                return string.Empty;
            }

            var combined = new StringBuilder();
            foreach (string part in parts)
            {
                string urlPart = tryCreateRelativeOrAbsolute(part);
                if (combined.Length > 0)
                {
                    urlPart = urlPart.TrimStart('/');
                }
                combined.Append(urlPart);
            }

            return VirtualPathUtility.RemoveTrailingSlash(combined.ToString());
		}

        /// <summary>
        /// Each part gets a trailing slash so consecutive parts join with exactly one separator;
        /// Combine strips the last one again.
        /// </summary>
        private static string tryCreateRelativeOrAbsolute(string s)
        {
			Uri virtualPath;
			// The TryCreate result is ignored; if parsing fails virtualPath stays null and the
			// ToString call throws.
			Uri.TryCreate(s, UriKind.RelativeOrAbsolute, out virtualPath);
            return VirtualPathUtility.AppendTrailingSlash(virtualPath.ToString());
        }
    }
}
