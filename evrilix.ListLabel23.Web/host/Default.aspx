<%@ Page Language="C#" %>
<script runat="server">
	protected void Page_Load(object sender, EventArgs e)
	{
		var ll = ASP.global_asax.NewListLabel();
		ll.FileRepository = SampleRepository.Instance;
		designer.ProjectFile = SampleRepository.ReportId;
		designer.ParentComponent = ll;
		ajax.FileUrl = Request.Url.GetLeftPart(UriPartial.Authority) + ResolveUrl("~/report.ll");
		activex.FileURL = ResolveUrl("~/report.ll");
	}
</script>
<!DOCTYPE html>
<html>
<head runat="server"><title>Report viewer</title></head>
<body>
<form runat="server">
	<asp:ScriptManager runat="server" />
	<ll:Html5ViewerControl ID="viewer" ReportName="scans.lst" runat="server" />
	<ll:DesignerControl ID="designer" runat="server" />
	<ll:AjaxViewer ID="ajax" Mode="Normal" Reflection="false" Width="500px" Height="400px" runat="server" />
	<ll:ListLabelWebViewer ID="activex" runat="server" />
</form>
</body>
</html>
