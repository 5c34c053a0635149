<%@ Application Language="C#" %>
<%@ Import Namespace="System.Data" %>
<%@ Import Namespace="System.IO" %>
<%@ Import Namespace="System.Web.Routing" %>
<%@ Import Namespace="evrilix.ListLabel23" %>
<%@ Import Namespace="evrilix.ListLabel23.Web" %>
<%@ Import Namespace="evrilix.ListLabel23.Web.WebDesigner.Server" %>
<script runat="server">
	// The sample report's data: orders and their scans.
	public static DataSet Orders()
	{
		var data = new DataSet("Sample");
		var orders = data.Tables.Add("Orders");
		orders.Columns.Add("OrderNo", typeof(int));
		var scans = data.Tables.Add("Scans");
		scans.Columns.Add("OrderNo", typeof(int));
		scans.Columns.Add("Barcode");
		scans.Columns.Add("Quantity", typeof(int));
		for (int i = 1; i <= 60; i++)
		{
			if (i % 20 == 1) orders.Rows.Add((i - 1) / 20 + 1);
			scans.Rows.Add((i - 1) / 20 + 1, "4711-" + i, i);
		}
		data.Relations.Add("Orders2Scans", orders.Columns["OrderNo"], scans.Columns["OrderNo"]);
		return data;
	}

	public static ListLabel NewListLabel()
	{
		var ll = new ListLabel();
		ll.SetDataBinding(Orders(), "Scans");
		ll.Variables.Add("Title", "Scans");
		return ll;
	}

	void Application_Start(object sender, EventArgs e)
	{
		Html5ViewerConfig.RegisterRoutes(RouteTable.Routes);
		WebDesignerConfig.RegisterRoutes(RouteTable.Routes);
		WebDesignerConfig.WebDesignerSetupFile = Server.MapPath("~/designsetup.xml");
		Html5ViewerConfig.OnListLabelRequest += (s, args) =>
		{
			args.NewInstance = NewListLabel();
			args.ExportPath = Path.Combine(Path.GetTempPath(), "ll23web");
		};
		// The Ajax viewer's preview file, served at ~/report.ll
		using (var ll = NewListLabel())
			ll.Export(new ExportConfiguration(LlExportTarget.Preview, Server.MapPath("~/report.ll"), "report.lst"));
	}
</script>
