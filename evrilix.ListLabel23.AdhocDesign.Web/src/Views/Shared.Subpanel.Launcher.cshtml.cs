namespace evrilix.ListLabel23.AdhocDesign.Web.Views
{
    using evrilix.ListLabel23.AdhocDesign.Properties;
    using RazorGenerator.Mvc;
    using System;
    using System.Web.WebPages;

    [System.CodeDom.Compiler.GeneratedCode("RazorGenerator", "2.0.0.0")]
    [PageVirtualPath("~/Views/SelratecAdhocDesigner/Shared.Subpanel.Launcher.cshtml")]
    internal class Shared_Subpanel_Launcher : System.Web.Mvc.WebViewPage<dynamic>
    {
        public Shared_Subpanel_Launcher()
        {
        }
        public override void Execute()
        {
            WriteLiteral("\r\n");


WriteLiteral("\r\n<div");

WriteLiteral(" style=\"display: none\"");

WriteLiteral(" id=\"LauncherSubPanel\"");

WriteLiteral(" class=\"SubPanelLoader\"");

WriteLiteral(">\r\n    <div");

WriteLiteral(" id=\"LauncherSection_Active\"");

WriteLiteral(">\r\n        <img");

WriteAttribute("src", Tuple.Create(" src=\"", 303), Tuple.Create("\"", 361)
, Tuple.Create(Tuple.Create("", 309), Tuple.Create<System.Object, System.Int32>(Html.StaticContentUrl("Images/spinner_dark_75.gif")
, 309), false)
);

WriteLiteral(" /><br />\r\n        <h1");

WriteLiteral(" id=\"LauncherStatus\"");

WriteLiteral("></h1><br />\r\n       <div");

WriteLiteral(" id=\"LauncherStatus_Details\"");

WriteLiteral("></div>\r\n    </div>\r\n    <div");

WriteLiteral(" id=\"LauncherSection_Error\"");

WriteLiteral(" style=\"display: none\"");

WriteLiteral(">\r\n        <img");

WriteAttribute("src", Tuple.Create(" src=\"", 550), Tuple.Create("\"", 604)
, Tuple.Create(Tuple.Create("", 556), Tuple.Create<System.Object, System.Int32>(Html.StaticContentUrl("Images/exclamation.png")
, 556), false)
);

WriteLiteral(" />\r\n        <h1");

WriteLiteral(" id=\"LauncherError\"");

WriteLiteral("></h1>\r\n        <pre");

WriteLiteral(" id=\"LauncherErrorDetails\"");

WriteLiteral("></pre>\r\n    </div>\r\n</div>");

        }
    }
}
#pragma warning restore 1591
