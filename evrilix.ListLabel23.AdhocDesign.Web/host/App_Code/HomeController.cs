/*
 * Serves the sample host's start page. It builds an in-memory customer and order data set, opens
 * an ad-hoc designer session over it and redirects the browser there. Saved projects are kept only
 * inside that session object.
 */
using System.Data;
using System.IO;
using System.Text;
using System.Web.Mvc;
using evrilix.ListLabel23.AdhocDesign;
using evrilix.ListLabel23.AdhocDesign.SessionHandling;
using evrilix.ListLabel23.AdhocDesign.Utils;
using evrilix.ListLabel23.AdhocDesign.Web;
using evrilix.ListLabel23.DataProviders;

/// <summary>Opens a new designer session over the sample data.</summary>
public class HomeController : Controller
{
	public ActionResult Index()
	{
		// New projects start as a simple table titled Orders over the wrapped data set.
		var options = new AdhocWebDesignerSessionOptions
		{
			DesignerTitle = "Ad-hoc Designer", DefaultProjectTitle = "Orders", DefaultProjectType = AdhocProjectType.SimpleTable, DataSource = new AdoDataProvider(Orders())
		};
		return this.RedirectToAdhocDesigner(new SampleSession(options));
	}

	/// <summary>Customers and their orders.</summary>
	public static DataSet Orders()
	{
		var data = new DataSet("Sample");
		var customers = data.Tables.Add("Customers");
		customers.Columns.Add("Id", typeof(int));
		customers.Columns.Add("Name");
		var orders = data.Tables.Add("Orders");
		orders.Columns.Add("CustomerId", typeof(int));
		orders.Columns.Add("Item");
		orders.Columns.Add("Amount", typeof(decimal));
		customers.Rows.Add(1, "Miller");
		customers.Rows.Add(2, "Smith");
		orders.Rows.Add(1, "Scanner", 120m);
		orders.Rows.Add(1, "Cable", 5m);
		orders.Rows.Add(2, "Printer", 250m);
		// The relation also adds a unique constraint on Id and a foreign key on CustomerId, so
		// every order row must name an existing customer or Add throws.
		data.Relations.Add("Customers2Orders", customers.Columns["Id"], orders.Columns["CustomerId"]);
		return data;
	}
}

/// <summary>A designer session that keeps its saved project in memory.</summary>
public class SampleSession : AdhocDesignerSessionBase
{
	/// <summary>
	/// Null until the first save, and while it is null LoadProject returns null.
	/// </summary>
	private string _saved;

	public SampleSession(AdhocDesignerSessionOptionsBase options) : base(options) { }

	protected override string GetProjectType() { return Options.DefaultProjectType.ToString(); }

	protected override string LoadProject()
	{
		// The stored text is turned back into UTF-16 bytes and read as a classic project, whose
		// ad-hoc part is returned.
		return _saved == null ? null : ProjectMergeUtil.ExtractAdhocProjectDataFromClassicProject(new MemoryStream(Encoding.Unicode.GetBytes(_saved)), Encoding.Unicode).ProjectContent;
	}

	public override void SaveProject(string serializedProject, SaveProjectContext context) { _saved = serializedProject; }
}
