using System;
using System.Linq;

namespace evrilix.ListLabel23.Web
{
	/// <summary>
	/// Shrinks a script for delivery: drops blank lines, whole-line // comments and, if asked, the indentation.
	/// </summary>
	internal class JSCompressor
	{
		private readonly bool _trimLines;

		public JSCompressor(bool trimLines) { _trimLines = trimLines; }

		public string Compress(string script) =>
			string.Join("\n", script.Split(new[] { "\r\n", "\n" }, StringSplitOptions.None)
				.Select(l => _trimLines ? l.Trim() : l.TrimEnd())
				.Where(l => l.Length > 0 && !l.TrimStart().StartsWith("//")));
	}
}
