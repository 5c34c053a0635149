namespace evrilix.ListLabel23.AdhocDesign.Web.Views
{
    using evrilix.ListLabel23.AdhocDesign.Properties;
    using RazorGenerator.Mvc;
    using System;
    using System.Web.WebPages;

    [System.CodeDom.Compiler.GeneratedCode("RazorGenerator", "2.0.0.0")]
    [PageVirtualPath("~/Views/SelratecAdhocDesigner/Shared.Subpanel.PreviewImage.cshtml")]
    internal class Shared_Subpanel_PreviewImage : System.Web.Mvc.WebViewPage<dynamic>
    {
        public Shared_Subpanel_PreviewImage()
        {
        }
        public override void Execute()
        {
            WriteLiteral("\r\n");


WriteLiteral("\r\n<div");

WriteLiteral(" id=\"PreviewImageSubPanel\"");

WriteLiteral(" class=\"SubPanel\"");

WriteLiteral(">\r\n    <div");

WriteLiteral(" id=\"PreviewImageWrapper\"");

WriteLiteral(" style=\"display: none\"");

WriteLiteral(">\r\n        <img");

WriteLiteral(" id=\"PreviewImage\"");

WriteLiteral(" alt=\"\"");

WriteLiteral(" style=\"max-width: 100%\"");

WriteLiteral(" />\r\n    </div>\r\n    <div");

WriteLiteral(" id=\"PreviewImageLoader\"");

WriteLiteral(" style=\"display: none; padding:1em\"");

WriteLiteral(" class=\"SubPanelLoader\"");

WriteLiteral(">\r\n        <img");

WriteAttribute("src", Tuple.Create(" src=\"", 535), Tuple.Create("\"", 593)
, Tuple.Create(Tuple.Create("", 541), Tuple.Create<System.Object, System.Int32>(Html.StaticContentUrl("Images/spinner_dark_75.gif")
, 541), false)
);

WriteLiteral(" /><br /><br />\r\n        <h1");

WriteLiteral(" id=\"PreviewImageLoader_Title\"");

WriteLiteral("><!-- JS content--></h1>\r\n");

WriteLiteral("        ");

Write(Html.JqmLinkButton(Resources.General_Cancel, "", null, true, true, null, "PreviewImagePanel_CancelPreview", true, false, null));

WriteLiteral("\r\n        <br />\r\n    </div>\r\n    <div");

WriteLiteral(" id=\"PreviewImagePanel_Error\"");

WriteLiteral(" style=\"display: none\"");

WriteLiteral(" class=\"SubPanelLoader\"");

WriteLiteral(">\r\n        <img");

WriteAttribute("src", Tuple.Create(" src=\"", 915), Tuple.Create("\"", 969)
, Tuple.Create(Tuple.Create("", 921), Tuple.Create<System.Object, System.Int32>(Html.StaticContentUrl("Images/exclamation.png")
, 921), false)
);

WriteLiteral(" />\r\n        <h1");

WriteLiteral(" id=\"PreviewImageError\"");

WriteLiteral("></h1>\r\n        <pre");

WriteLiteral(" id=\"PreviewImageErrorDetails\"");

WriteLiteral("></pre>\r\n    </div>\r\n</div>");

        }
    }
}
#pragma warning restore 1591
