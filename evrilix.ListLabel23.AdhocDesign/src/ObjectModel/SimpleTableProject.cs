/*
 * Table project that starts with an empty table definition and a table layout, and takes its
 * identifiers from that table.
 */
using System.ComponentModel;

namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
	[EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
	public class SimpleTableProject : AdhocProject
	{
		#region Public Properties

		public SimpleTable TableDefinition { get; set; }

		#endregion

		#region Constructur

		public SimpleTableProject()
		{
			this.TableDefinition = new SimpleTable();
			this.Layout = new TableProjectLayout();
		}
		#endregion

		public override string ProjectTypeCode => PROJECTTYPE_SIMPLETABLE;

		protected override void ExtractUsedIdentifiers(IUsedIdentifierList result)
		{
			// If the table definition is set to null, the project contributes no identifiers.
			this.TableDefinition?.ExtractUsedIdentifiers(result);
		}
	}
}
