// The stand-in engine's designer: a plain WinForms dialog that lists the job's tables, fields and variables
// and writes the chosen ones into the engine's layout file.
using System.Linq;
using System.Windows.Forms;

namespace ReportEngine
{
	public sealed class DesignerForm : Form
	{
		private readonly ReportLayout _layout;
		private readonly TextBox _title = new TextBox { Dock = DockStyle.Top };
		private readonly ComboBox _table = new ComboBox { Dock = DockStyle.Top, DropDownStyle = ComboBoxStyle.DropDownList };
		private readonly CheckedListBox _variables = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
		private readonly CheckedListBox _columns = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };

		public DesignerForm(string caption, ReportJob job, ReportLayout layout)
		{
			_layout = layout;
			Name = "ReportEngineDesigner";
			Text = string.IsNullOrEmpty(caption) ? "Designer" : caption;
			Width = 640;
			Height = 480;
			StartPosition = FormStartPosition.CenterScreen;
			_title.Text = layout.Title;
			_table.Items.Add(string.Empty);
			_table.Items.AddRange(job.Tables.Cast<object>().ToArray());
			_table.SelectedItem = job.Tables.Contains(layout.Table) ? layout.Table : string.Empty;
			foreach (var v in job.Variables)
				_variables.Items.Add(v.Name, layout.Variables == null || layout.Variables.Contains(v.Name));
			foreach (var f in job.Fields)
				_columns.Items.Add(f.Name, layout.Columns == null || layout.Columns.Contains(f.Name));

			var lists = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 2 };
			lists.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
			lists.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50));
			lists.Controls.Add(Group("Variables", _variables), 0, 0);
			lists.Controls.Add(Group("Fields (columns)", _columns), 1, 0);
			var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Right };
			var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Right };
			var buttons = new Panel { Dock = DockStyle.Bottom, Height = 30 };
			buttons.Controls.Add(ok);
			buttons.Controls.Add(cancel);
			Controls.Add(lists);
			Controls.Add(_table);
			Controls.Add(new Label { Text = "Table", Dock = DockStyle.Top });
			Controls.Add(_title);
			Controls.Add(new Label { Text = "Title", Dock = DockStyle.Top });
			Controls.Add(buttons);
			AcceptButton = ok;
			CancelButton = cancel;
			ok.Click += (s, e) => Apply();
		}

		private static GroupBox Group(string text, Control content)
		{
			var box = new GroupBox { Text = text, Dock = DockStyle.Fill };
			box.Controls.Add(content);
			return box;
		}

		private void Apply()
		{
			_layout.Title = _title.Text;
			_layout.Table = _table.SelectedItem as string;
			_layout.Variables = _variables.CheckedItems.Cast<string>().ToList();
			_layout.Columns = _columns.CheckedItems.Cast<string>().ToList();
		}
	}
}
