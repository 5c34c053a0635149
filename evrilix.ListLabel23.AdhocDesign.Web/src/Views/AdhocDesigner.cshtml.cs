/*
 * Renders a plain HTML page for one designer session: the title, the project type and the raw
 * project JSON. It then adds a GET link for each of four read actions and a POST form for each of
 * four write actions, all aimed at the controller base URL followed by the action name, a slash
 * and the session id. The project is decoded once up front, so the preview and save forms can post
 * a re-encoded copy.
 */
namespace evrilix.ListLabel23.AdhocDesign.Web.Views
{
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using evrilix.ListLabel23.AdhocDesign.Utils;
    using evrilix.ListLabel23.AdhocDesign.Web.Infrastructure;
    using evrilix.ListLabel23.AdhocDesign.Web.ViewModels;
    using System.Web.Mvc.Html;
    using System.Web.WebPages;

    /// <summary>
    /// The designer page in its plainest form (the browser-side designer app is not part of this code): shows the session's
    /// project and links the controller's actions.
    /// </summary>
    [PageVirtualPath("~/Views/SelratecAdhocDesigner/AdhocDesigner.cshtml")]
    internal class AdhocDesigner : System.Web.Mvc.WebViewPage<AdhocDesignerModel>
    {
        public override void Execute()
        {
            var session = Model.DesignerSession;
            // project is the session's JSON as stored and is shown unchanged; upload, decoded from
            // it, is what the forms post.
            string url = Model.ControllerBaseUrl, id = session.SessionId, project = session.GetProject();
            // The forms post the project with a source table (the first table of the data when it has none): saving needs one.
            var upload = AdhocObjectJsonSerializer.Instance.DecodeJson<AdhocProject>(project);
            // Only a SimpleTableProject without a source table is patched, e.g. a first table
            // named Orders gives "Orders()"; other projects post as decoded.
            if (upload is SimpleTableProject table && table.TableDefinition.SourceTablePath == null)
                table.TableDefinition.SourceTablePath = session.GetDataSchema().Tables[0].TableName + "()";

WriteLiteral("<!DOCTYPE html>\r\n<html>\r\n<head>\r\n    <meta charset=\"utf-8\" />\r\n    <title>");
Write(session.Options.DesignerTitle);
WriteLiteral("</title>\r\n    <link rel=\"stylesheet\" href=\"");
Write(string.Format(Model.EmbeddedResourceUrlTemplate, AdhocWebDesignerBundleConfig.StyleBundle));
WriteLiteral("\" />\r\n</head>\r\n<body>\r\n    <h1>");
Write(session.Options.DesignerTitle);
WriteLiteral("</h1>\r\n    <p>Project type: ");
Write(session.ProjectType);
WriteLiteral("</p>\r\n    <pre id=\"AdhocProject\">");
Write(project);
WriteLiteral("</pre>\r\n    <ul>\r\n");
            foreach (var action in new[] { "GetProject", "GetDataStructure", "GetServerParameters", "TouchSession" })
            {
WriteLiteral("        <li><a href=\"");
// The base URL is joined with no separator, so it must end with '/', e.g. ".../Designer/" plus
// GetProject and id abc gives ".../Designer/GetProject/abc".
Write(url + action + "/" + id);
WriteLiteral("\">");
Write(action);
WriteLiteral("</a></li>\r\n");
            }
WriteLiteral("    </ul>\r\n");
            foreach (var action in new[] { "CreatePreviewImage", "SaveProject", "CancelCurrentJob", "CloseSession" })
            {
WriteLiteral("    <form method=\"post\" action=\"");
Write(url + action + "/" + id);
WriteLiteral("\">\r\n");
                if (action == "CreatePreviewImage" || action == "SaveProject")
                {
WriteLiteral("        <textarea name=\"json\">");
// The same serializer re-encodes the project with its $type name and wraps it under a Project key,
// e.g. {"Project":{...}}.
Write("{\"Project\":" + AdhocObjectJsonSerializer.Instance.EncodeJson(upload) + "}");
WriteLiteral("</textarea>\r\n");
                }
                if (action == "CreatePreviewImage")
                {
// The checkbox comes before the hidden field of the same name, so a checked box posts "true" then
// "false" and an unchecked one only "false"; MVC's bool binding takes the first value.
WriteLiteral("        <label><input type=\"checkbox\" name=\"allowSvg\" value=\"true\" /> SVG</label>\r\n");
WriteLiteral("        <input type=\"hidden\" name=\"allowSvg\" value=\"false\" />\r\n");
                }
                if (action == "CloseSession")
                {
WriteLiteral("        <input type=\"hidden\" name=\"delaySecs\" value=\"0\" />\r\n");
                }
WriteLiteral("        <input type=\"submit\" value=\"");
Write(action);
WriteLiteral("\" />\r\n    </form>\r\n");
            }
Write(Html.Partial("~/Views/SelratecAdhocDesigner/Shared.Subpanel.PreviewImage.cshtml"));
Write(Html.Partial("~/Views/SelratecAdhocDesigner/Shared.Subpanel.Launcher.cshtml"));
WriteLiteral("\r\n</body>\r\n</html>\r\n");
        }
    }
}
