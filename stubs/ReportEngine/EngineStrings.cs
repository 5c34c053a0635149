// Stand-in for the string table of the engine's resource DLL: the UI texts that the wrapper (LlCore), the web viewer and
// the web designer load by their ids (LoadString).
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
			// parameter and result types of designer functions
			[1] = "Any",
			[2] = "Number",
			[3] = "Date",
			[4] = "String",
			[5] = "Boolean",
			[6] = "Drawing",
			[7] = "Barcode",
			[3850] = "The data source holds no table: there is nothing to print or design.",
			[9059] = "Error",
			[16038] = "Invalid report parameters",
			[16118] = "(empty)",
			// colour schemes of charts and tables: "scheme=display name"
			[32061] = "Classic=Classic",
			[32062] = "UnderWater=Under Water",
			[32063] = "Forester=Forester",
			[32064] = "Artichoke=Artichoke",
			[32065] = "DiscoPop=Disco Pop",
			[32066] = "IntoTheGreen=Into the Green",
			[32067] = "RetroForever=Retro Forever",
			[32068] = "CityCruiser=City Cruiser",
			[32069] = "Antarctica=Antarctica",
			[32070] = "OldTimes=Old Times",
			[32071] = "InTheJungle=In the Jungle",
			[32072] = "Poolside=Poolside",
			[32073] = "SummerDay=Summer Day",
			[32074] = "HotAirBalloon=Hot Air Balloon",
			[32075] = "GrayScale=Gray Scale",
			[32076] = "Green=Green",
			[32077] = "Red=Red",
			[32078] = "Blue=Blue",
			[32079] = "Summermist=Summer Mist",
			[32080] = "Hibernation=Hibernation",
			[32081] = "Oceanographer=Oceanographer",
			[32082] = "Remix=Remix",
			[32083] = "SandyDesert=Sandy Desert",
			[32084] = "DeciduousTree=Deciduous Tree",
			[32085] = "evrilix=evrilix",
			[32086] = "evrilixBlue=evrilix Blue",
			[32087] = "evrilixGreen=evrilix Green",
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
			[33527] = "The data source holds no table: there is nothing to print or design.",
		};

		/// <summary>The text of the id in the module, or null.</summary>
		public static string Get(IntPtr module, uint id) => module == Module && Texts.TryGetValue(id, out var text) ? text : null;
	}
}
