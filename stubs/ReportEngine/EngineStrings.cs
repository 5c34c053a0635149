// Stand-in for the string table of the engine's resource DLL: the UI texts that the web viewer and the web designer
// load by their ids (LoadString).
using System;
using System.Collections.Generic;

namespace ReportEngine
{
	public static class EngineStrings
	{
		/// <summary>The "module handle" of the resource table.</summary>
		public static readonly IntPtr Module = new IntPtr(0x23);

		private static readonly Dictionary<uint, string> Texts = new Dictionary<uint, string>
		{
			[9059] = "Error",
			[16038] = "Invalid report parameters",
			[16118] = "(empty)",
			[33430] = "Start the designer",
			[33432] = "Please be patient...",
			[33433] = "The designer was started.",
			[33434] = "Web Designer",
			[33435] = "Not supported",
			[33436] = "The designer runs on Windows only.",
			[33437] = "OK, close",
			[33438] = "Download the Web Designer",
			[33439] = "Retry?",
			[33441] = "An error occurred.",
			[33442] = "No handler for OnUpdateStatus.",
			[33443] = "Loading the configuration file...",
			[33444] = "Loading the project file...",
			[33445] = "Loading the data sources...",
			[33446] = "Loading data source details...",
			[33447] = "Testing the connection...",
			[33448] = "Close the designer?",
			[33449] = "The designer session is no longer valid.",
			[33451] = "The designer could not be started.",
			[33452] = "If the designer does not start, download and install it first.",
		};

		/// <summary>The text of the id in the module, or null.</summary>
		public static string Get(IntPtr module, uint id) => module == Module && Texts.TryGetValue(id, out var text) ? text : null;
	}
}
