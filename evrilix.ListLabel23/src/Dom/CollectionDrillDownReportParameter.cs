namespace evrilix.ListLabel23.Dom
{
    using System;
    using System.Collections;
    using System.CodeDom;
    using System.Collections.Generic;

    /// <summary>
    /// collection of report parameters that are transferred from PDF to PDF
    /// </summary>
    public class CollectionDrillDownReportParameter : DomCollectionBase
	{
		internal CollectionDrillDownReportParameter(DomItem item) : base(item)
		{
		}

		// fill list with data of table
		internal override void InitializeList()
		{
			// Clear before refilling keeps repeated initialization from duplicating parameters.
			Clear();
			int count = this.DomItem.ItemCount;
			for (int loop = 0; loop < count; loop++)
				Insert(loop, new DrillDownReportParameterListItem(this.DomItem[loop]));
		}

		internal override void GenerateCode(CodeMemberMethod method, string prefix, ref Hashtable objectNames)
		{
			// An empty collection emits no statements at all, not even the Clear call, so the
			// generated code leaves any existing parameters in place.
			if (this.Count > 0)
			{
				//	Clear drilldown parameters
				CodeExpression expression = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(prefix), "Clear()");
				method.Statements.Add(expression);

				// Insert drilldown parameters
				IEnumerator ie = GetEnumerator();
				while (ie.MoveNext())
				{
					DrillDownReportParameterListItem item = (DrillDownReportParameterListItem)ie.Current;
					// Builds a qualified enum member such as
					// "Namespace.ReportParameterValueType.Member"; with "F" formatting a flags
					// value may list several names, and only the first one before the comma is
					// kept.
					string type = item.ContentType.GetType().ToString() + "." + item.ContentType.ToString("F").Split(',')[0];
					// Name and value are inserted between quotes without escaping, so a quote or
					// backslash inside them ends up verbatim in the generated source.
					expression = new CodeFieldReferenceExpression(new CodeTypeReferenceExpression(prefix), 
						string.Format("AddNew(\"{0}\",\"{1}\",{2})", item.Name, item.Value, type));
					method.Statements.Add(expression);
				}
			}
		}

		/// <summary>
		/// add new report parameter
		/// </summary>
		/// <param name="name">name must begin with "@"</param>
		/// <param name="value">value of report parameter</param>
		/// <param name="type">type of report parameter</param>
		/// <returns>newly created drilldown report parameter item object</returns>
		public DrillDownReportParameterListItem AddNew(string name, string value, ReportParameterValueType type)
		{
			// The name is normalized before the item is created, so the stored name always
			// contains "@".
			name = ModifyName(name);
			return new DrillDownReportParameterListItem(this, name, value, type);
		}

		/// <summary>
		/// indexed access to <see cref="CollectionDrillDownReportParameter"/> item
		/// </summary>
        /// <param name="index">index</param>
        /// <returns><see cref="DrillDownReportParameterListItem"/> object</returns>
		public DrillDownReportParameterListItem this[int index] { get { return (DrillDownReportParameterListItem)List[index]; } }

		internal string ModifyName(string name)
		{
			string ret = name;
			// This only checks that "@" occurs somewhere in the name, not that it comes first, so
			// "a@b" is returned unchanged.
			if (name.IndexOf("@") < 0)
				ret = "@" + name;

			return ret;
		}
	}
}
