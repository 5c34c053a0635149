namespace evrilix.ListLabel23.Dom
{
    using System.CodeDom;
    using System.Collections;
    using System.Reflection;

    /// <summary>
    /// Representing a descendant of the crosstab object, the crosstab cells object contains methods to access cells in the crosstab content area.
    /// </summary>
    public class PropertyCrosstabCells : DomItem
	{
		internal PropertyCrosstabCells(DomItem item) : base(item.Parent, item.Handle)
		{
		}

		/// <summary>
		/// The probing loops run until the indexer throws LL_Parameter_Exception. If a lookup
		/// returns null instead, a loop stops without the catch running, and the bounds keep their
		/// initial values.
		/// </summary>
		private void InternalGenerateCode(CodeMemberMethod internalMethod, string internalPrefix, 
            Hashtable internalObjectNames, bool internalSubCells = false)
		{
			int rows = 0;
			int lastRow = 0;
			int maxColumns = 0;
			int lastColumn = 0;
			int subCells = 1;
			int maxSubCells = 0;

			try
			{
				// This walks along row 0 until an access fails; the last valid index becomes
				// lastColumn. For example, if indices 0 to 2 work and 3 throws, lastColumn is 2.
				for (; this[rows, maxColumns] != null; maxColumns++) ;
			}
			catch (LL_Parameter_Exception)
			{
				lastColumn = maxColumns-1;
				maxColumns = 0;	
			}

			try
			{
				// The walk continues from the reset maxColumns of 0; the last valid row index
				// becomes lastRow, which bounds the outer row loop.
				for (; this[rows, maxColumns] != null; rows++) ;
			}
			catch (LL_Parameter_Exception)
			{
				lastRow = rows-1;
				rows = 0;	
			}

			try
			{
				// Sub cell probing starts at 1, so maxSubCells is the last valid sub index. For
				// example, if 1 and 2 work and 3 throws, the result is 2.
				for (; this[rows, maxColumns, subCells] != null; subCells++) ;
			}
			catch (LL_Parameter_Exception)
			{
				maxSubCells = subCells-1;
				subCells = 1;	
			}

			if (!internalSubCells)
			{
				for (int row = 0; row <= lastRow; row++)
				{
					for (int col = 0; col <= lastColumn; col++)
					{
						// The indices are emitted as snippet text, so the generated code indexes
						// the prefix variable directly, such as prefix[1,0].
						CodeExpression[] ex = { new CodeSnippetExpression(row.ToString()), 
											new CodeSnippetExpression(col.ToString()) };
						CodeIndexerExpression quotedExpression = new CodeIndexerExpression(
							new CodeVariableReferenceExpression(internalPrefix), ex);

						// Only properties that can be both read and written are emitted, so
						// object-valued properties such as Font or Frame, which have getters only,
						// are skipped.
						foreach (PropertyInfo p in this[row, col].GetType().GetProperties())
						{
							if (p.CanWrite && p.CanRead)
							{
								// The indexer is called again for every property, so each property
								// read goes through a new DOM lookup.
								object val = p.GetValue(this[row, col], null);
								if (val != null)
								{
									CodeFieldReferenceExpression left = new CodeFieldReferenceExpression (quotedExpression, p.Name);
									// Every value is emitted as a string literal, which matches
									// the string-typed properties of these wrappers.
									CodePrimitiveExpression right = new CodePrimitiveExpression(val.ToString());
									ListLabelCodeDomHelper.WriteValue(internalMethod, left, right);
								}
							}
						}
					}
				}
				if (maxSubCells > 0)
				{
					// After the plain cells, a second pass emits the sub cells, and the return
					// ends this call there.
					InternalGenerateCode(internalMethod, internalPrefix, internalObjectNames, true);
					return;
				}
			}
			else
			{
				for (int row = 0; row <= lastRow; row++)
				{
					for (int col = 0; col <= lastColumn; col++)
					{
						// This pass starts at sub cell 0, while the probe above starts at 1.
						for (int subCell = 0; subCell <= maxSubCells; subCell++)
						{
							CodeExpression[] ex = { new CodeSnippetExpression(row.ToString()), 
												new CodeSnippetExpression(col.ToString()), 
												new CodeSnippetExpression(subCell.ToString()) };
							CodeIndexerExpression quotedExpression = new CodeIndexerExpression(
								new CodeVariableReferenceExpression(internalPrefix), ex);
							foreach (PropertyInfo p in this[row, col, subCell].GetType().GetProperties())
							{
								if (p.CanWrite && p.CanRead)
								{
									object val = p.GetValue(this[row, col, subCell], null);
									if (val != null)
									{
										CodeFieldReferenceExpression left = new CodeFieldReferenceExpression (quotedExpression, p.Name);
										CodePrimitiveExpression right = new CodePrimitiveExpression(val.ToString());
										ListLabelCodeDomHelper.WriteValue(internalMethod, left, right);
									}
								}
							}
						}
					}
				}
			}
		}

		internal override void GenerateCode(CodeMemberMethod method, string prefix, Hashtable objectNames)
		{
			InternalGenerateCode(method, prefix, objectNames);
		}

		internal override void CopyFrom(DomItem source, bool internalSubCells = false)
		{
			// Copying is allowed only between objects of equal type, so the cast below cannot
			// yield null after this check.
			if (!Helper.ObjectsAreOfEqualType(this, source))
				throw new LL_InvalidOperation_Exception("CopyFrom can only be used with equal types.");

			PropertyCrosstabCells sourceCells = source as PropertyCrosstabCells;

			int rows = 0;
			int lastRow = 0;
			int maxColumns = 0;
			int lastColumn = 0;
			// This probe starts at sub index 0, while code generation starts its probe at 1, so
			// the two methods can count sub cells differently.
			int subCells = 0;
			int maxSubCells = 0;

			try
			{
				for (; sourceCells[rows, maxColumns] != null; maxColumns++) ;
			}
			catch (LL_Parameter_Exception)
			{
				lastColumn = maxColumns-1;
				maxColumns = 0;	
			}

			try
			{
				for (; sourceCells[rows, maxColumns] != null; rows++) ;
			}
			catch (LL_Parameter_Exception)
			{
				lastRow = rows-1;
				rows = 0;	
			}

			try
			{
				for (; sourceCells[rows, maxColumns, subCells] != null; subCells++) ;
			}
			catch (LL_Parameter_Exception)
			{
				maxSubCells = subCells-1;
				subCells = 1;	
			}			
			
			if (!internalSubCells)
			{
				// Each cell copies from the cell at the same index in the source. The bounds come
				// only from probing the source, so the target must have at least as many cells.
				for (int row = 0; row <= lastRow; row++)
					for (int col = 0; col <= lastColumn; col++)
						this[row, col].CopyFrom(sourceCells[row, col]);
				if (maxSubCells > 0)
				{
					// Sub cells are copied in a second pass; the recursion with true goes only
					// into the else branch, so it cannot recurse again.
					CopyFrom(source, true);
					return;
				}
			}
			else
			{
				for (int row = 0; row <= lastRow; row++)
					for (int col = 0; col <= lastColumn; col++)
						for (int subCell = 0; subCell <= maxSubCells; subCell++)
							this[row, col, subCell].CopyFrom(sourceCells[row, col, subCell]);
			}
		}

		/// <summary>
		/// The public overload always starts with the plain cells pass.
		/// </summary>
		public override void CopyFrom(DomItem source)
		{
			CopyFrom(source, false);
		}

        /// <summary>
        /// the all property represents all cells in the content area and (since content cells are collections) can be used to define common properties 
        /// for all the crosstab's content cells
        /// </summary>
		public CrosstabCellContent All
		{ 
			get 
			{
				// "Cell[,]" addresses all content cells at once.
				DomItem temp = this.GetObject("Cell[,]", true);
                return (temp != null) ? new CrosstabCellContent(temp) : null;
			} 
		}

        /// <summary>
        /// the default indexer yields the content cell which is defined by specifying a row index (columns can be omitted, selecting "all columns"). 
        /// Content cells are numbered from 0 to n-1 for n rows as well as from 0 to n-1 for n columns. 
        /// These indices are ascending from top to bottom as well as from left to right, ignoring sort order or the choice of swapping columns or rows.
        /// </summary>
        /// <param name="rowLevel">the line index, starting from 0</param>
		public CrosstabCellContent Column(int rowLevel)
		{
			// Leaving an index position empty selects every row or column at that position.
			DomItem temp = this.GetObject(string.Format("Cell[{0},]", rowLevel), true);
            return (temp != null) ? new CrosstabCellContent(temp) : null;
		}

        /// <summary>
        /// the default indexer yields the content cell which is defined by specifying a colum index (rows can be omitted, selecting "all rows"). 
        /// Content cells are numbered from 0 to n-1 for n rows as well as from 0 to n-1 for n columns. 
        /// These indices are ascending from top to bottom as well as from left to right, ignoring sort order or the choice of swapping columns or rows.
        /// </summary>
        /// <param name="columnLevel">the column index, starting from 0</param>
        public CrosstabCellContent Row(int columnLevel)
		{
			DomItem temp = this.GetObject(string.Format("Cell[,{0}]", columnLevel), true);
            return (temp != null) ? new CrosstabCellContent(temp) : null;
		}

        /// <summary>
        /// indexed access to determine a specific content cell in the crosstab object.
        /// The default indexer yields the content cell which is defined by specifying a certain column row row. 
        /// Content cells are numbered from 0 to n-1 for n rows as well as from 0 to n-1 for n columns. 
        /// These indices are ascending from top to bottom as well as from left to right, ignoring sort order or the choice of swapping columns or rows.
        /// </summary>
        /// <param name="rowLevel">the row index, starting from 0</param>
        /// <param name="columnLevel">the column index, starting from 0</param>
        /// <value>A <see cref="CrosstabCellContent"/> object or null if not found.</value>
        public CrosstabCellContent this[int rowLevel, int columnLevel]
		{
			get 
			{
                try
                {
                    // An unknown cell path returns null instead of throwing; the probing loops
                    // rely on LL_Parameter_Exception, which is not caught here.
                    DomItem temp = this.GetObject(string.Format("Cell[{0},{1}]", rowLevel, columnLevel), true);
                    return (temp != null) ? new CrosstabCellContent(temp) : null;
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
			}
		}

        /// <summary>
        /// this variant accesses a certain content cell via its column and row index as well as its sub cell index. 
        /// This way the direct access to subcells is possible even when the crosstab only contains overall cells due to missing subcell label formulas.
        /// </summary>
        /// <param name="rowLevel">the row index, starting from 0</param>
        /// <param name="columnLevel">the column index, starting from 0</param>
        /// <param name="subColumnLevel">the subcolumn index, starting from 0</param>
        /// <value>A <see cref="CrosstabCellContent"/> object or null if not found.</value>
        public CrosstabCellContent this[int rowLevel, int columnLevel, int subColumnLevel]
		{
			get 
			{
                try
                {
                    // Same rule as the two-index indexer: an unknown property gives null, other
                    // exceptions propagate.
                    DomItem temp = this.GetObject(string.Format("Cell[{0},{1},{2}]", rowLevel, columnLevel, subColumnLevel), true);
                    return (temp != null) ? new CrosstabCellContent(temp) : null;
                }
                catch (LL_UnknownProperty_Exception)
                {
                    return null;
                }
			}
		}
    }
}
