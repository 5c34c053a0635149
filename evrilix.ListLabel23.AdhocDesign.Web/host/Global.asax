<%@ Application Language="C#" %>
<%@ Import Namespace="System.Web.Mvc" %>
<%@ Import Namespace="System.Web.Routing" %>
<%@ Import Namespace="evrilix.ListLabel23.AdhocDesign.Converter" %>
<%@ Import Namespace="evrilix.ListLabel23.AdhocDesign.Web" %>
<script runat="server">
	void Application_Start(object sender, EventArgs e)
	{
		// The designer offers the paper sizes of this machine's default printer.
		ProjectConverterUtils.DefaultPrinterName = new System.Drawing.Printing.PrinterSettings().PrinterName;
		AdhocWebDesigner.Setup(new AdhocWebDesignerSettings());
		AdhocWebDesigner.RegisterRoutes();
		RouteTable.Routes.MapRoute("Default", "{controller}/{action}/{id}", new { controller = "Home", action = "Index", id = UrlParameter.Optional });
	}
</script>
