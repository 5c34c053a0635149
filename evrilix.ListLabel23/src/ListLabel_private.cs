/*
 * Declares report fields and variables from a relational data provider, then runs a print job or
 * opens the designer on that data. The print and design paths each take a root table: the
 * provider's first table, or the one named by DataMember. They register that table with Core and
 * pass its first row, or its schema row when it is empty, to DefineData. DefineData declares the
 * row's columns and then follows relations from the child table to its parent rows, recursing with
 * growing identifier prefixes. Core.VisitedRelations is shared across that recursion and stops it
 * from looping. InitPrintingFromRelationalDataSource must run before DefineData when printing,
 * because it stores the provider's relations and tables in the fields DefineData reads. Printing
 * then enumerates the rows again, redefining data and calling LlPrint for each record before
 * ending the job and showing or handing over the preview file.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Design;
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.DesignerExtensions;
using System.Collections.ObjectModel;
using System.IO;

namespace evrilix.ListLabel23
{
    public partial class ListLabel : Component, IDesignerFunctionEnumeration, IDesignerObjectEnumeration, IDisposable
	{
        #region internal data imports
        internal void DefineData(IDataProvider dataSource, ITableRow row, int level, string prefix, int recursionLevel, DataDefinitionModes flags, string[] parentPath, ReadOnlyCollection<string> usedIdentifiersOverride)
        {
            // When this is false, the depth limit, the visited-relation check and the
            // self-reference check below are all skipped. The walk is then bounded only by the
            // length of parentPath.
            bool recursionAllowed = this.DataBindingMode < DataBindingMode.DelayLoad || Core.DomActive || parentPath == null;  

            // The visited set is cleared only by the outermost call, so the whole recursive walk
            // from one root row shares it.
            if (recursionLevel == 0)
                Core.VisitedRelations.Clear();
                    
            // Root calls pass level -1, so the test becomes recursionLevel + 1 > Max. With a
            // maximum of 3, recursionLevels 0, 1 and 2 are processed and 3 returns.
            if (recursionAllowed && recursionLevel - level > MaximumDataDefinitionRecursionDepth)
                return;

            // Only the unprefixed root call is filtered here. If the project uses no field or
            // variable that starts with the table name, nothing is declared for it at all.
            string tableName = row.TableName;
            if (string.IsNullOrEmpty(prefix) && !Core.LlPrintIsFieldUsed(tableName + "*") && !Core.LlPrintIsVariableUsed(tableName + "*"))
                return;
            
            // BaseIdentifiers declares the row's own columns, named after prefix, or after the
            // table name when there is no prefix.
            if ((flags & DataDefinitionModes.BaseIdentifiers) != 0)
            {
                // In DelayLoad mode and above, only the RowModeField flag decides between fields
                // and variables.
                if (this.DataBindingMode >= DataBindingMode.DelayLoad)
                {
                    if ((flags & DataDefinitionModes.RowModeField) != 0)
                        this.Fields.AddFromInterface(row, string.IsNullOrEmpty(prefix) ? tableName : prefix, this.AutoDefineField);
                    else
                        this.Variables.AddFromInterface(row, string.IsNullOrEmpty(prefix) ? tableName : prefix, this.AutoDefineVariable);
                }
                else if (level > 0 || (level == 0 && this.AutoMasterMode != LlAutoMasterMode.AsVariables))
                {
                    // This branch handles a positive level, or level 0 when AutoMasterMode is not
                    // AsVariables, and declares fields.
                    if (string.IsNullOrEmpty(prefix))
                    {
                        // The DataMember table under AsVariables is still added to Fields here,
                        // but it uses the variable callback.
                        if (this.AutoMasterMode == LlAutoMasterMode.AsVariables && tableName == DataMember)
                            this.Fields.AddFromInterface(row, tableName, this.AutoDefineVariable);
                        else
                            this.Fields.AddFromInterface(row, tableName, this.AutoDefineField);
                    }
                    else
                    {
                        Fields.AddFromInterface(row, prefix, this.AutoDefineField);
                    }
                }
                else if (level < 0 || (level == 0 && this.AutoMasterMode == LlAutoMasterMode.AsVariables))
                {
                    // This branch handles a negative level, such as the -1 passed by the root
                    // calls, or level 0 under AsVariables, and declares variables.
                    if (string.IsNullOrEmpty(prefix))
                    {
                        Variables.AddFromInterface(row, tableName, this.AutoDefineVariable);
                    }
                    else
                    {
                        Variables.AddFromInterface(row, prefix, this.AutoDefineVariable);
                    }
                }
            }

            // ParentIdentifiers walks upward through relations. It needs the row to resolve parent
            // rows and needs the relations stored by the init or design method.
            if ((flags & DataDefinitionModes.ParentIdentifiers) != 0 && row.SupportsGetParentRow && _relationsOfCurrentProvider != null)
            {

                foreach (var tableRelation in _relationsOfCurrentProvider)
                {
                    // A parentPath pins the walk to one chain: at depth n, only the relation named
                    // parentPath[n] is followed.
                    if (parentPath != null && parentPath.Length >= recursionLevel && tableRelation.RelationName != parentPath[recursionLevel])
                        continue;

                    ICrossProviderTableRelation crossProviderTableRelation = tableRelation as ICrossProviderTableRelation;

                    // A cross-provider relation that cannot resolve parent rows gives nothing to
                    // descend into.
                    if (crossProviderTableRelation != null && !crossProviderTableRelation.SupportsGetParentRow)
                        continue;

                    // Only relations in which the current table is the child are followed, so the
                    // walk always moves from child to parent.
                    if (tableName != tableRelation.ChildTableName)
                        continue;

                    string uniqueRelationName = tableRelation.ChildTableName + "." + tableRelation.ChildColumnName + "@" + tableRelation.ParentTableName + "." + tableRelation.ParentColumnName;

                    // Skipping a relation that is already in the set breaks cycles such as A→B→A.
                    if (recursionAllowed && Core.VisitedRelations.Contains(uniqueRelationName))
                        continue; 

                    // don't allow self-referencing tables past the root level
                    if (recursionAllowed && tableRelation.ParentTableName == tableRelation.ChildTableName && recursionLevel > level)
                        continue;
                        
                    // The relation is marked before descending and unmarked after it, or when it
                    // is skipped below. The set therefore holds the relations on the current path,
                    // and a sibling branch may still reuse them.
                    Core.VisitedRelations.Add(uniqueRelationName);

                    string identifierPrefix;

					if (string.IsNullOrEmpty(prefix))
					{
					    // Tabs in the key are replaced with underscores. Each underscored
					    // qualifier is mapped back to its original text in
					    // _originalRelationQualifiersDictionary so the original can be recovered
					    // later.
					    if (uniqueRelationName.Contains("\t"))
					    {
					        string childUnit = tableRelation.ChildTableName + "." + tableRelation.ChildColumnName;
					        string parentUnit = tableRelation.ParentTableName + "." + tableRelation.ParentColumnName;

					        _originalRelationQualifiersDictionary[childUnit.Replace('\t', '_')] = childUnit;
					        _originalRelationQualifiersDictionary[parentUnit.Replace('\t', '_')] = parentUnit;
					        uniqueRelationName = uniqueRelationName.Replace('\t', '_');
					    }
					    identifierPrefix = uniqueRelationName + ":";
					}
					else if (!prefix.EndsWith(":"))
					{
					    identifierPrefix = prefix + "." + tableRelation.ChildColumnName + "@" + tableRelation.ParentTableName + "." + tableRelation.ParentColumnName + ":";
					}
					else
					{
					    string unit = prefix + tableRelation.ChildTableName + "." + tableRelation.ChildColumnName + "@" + tableRelation.ParentTableName + "." + tableRelation.ParentColumnName;
					    if (unit.Contains("\t"))
					    {
					        string childUnit = tableRelation.ChildTableName + "." + tableRelation.ChildColumnName;
					        string parentUnit = tableRelation.ParentTableName + "." + tableRelation.ParentColumnName;

					        _originalRelationQualifiersDictionary[childUnit.Replace('\t', '_')] = childUnit;
					        _originalRelationQualifiersDictionary[parentUnit.Replace('\t', '_')] = parentUnit;
					        unit = unit.Replace('\t', '_');
					    }
					    identifierPrefix = unit + ":";
					}

                    // An explicit identifier list, when supplied, must contain at least one entry
                    // starting with the prefix. Otherwise the branch is dropped and its visited
                    // mark is undone.
                    if (usedIdentifiersOverride != null)
                    {
                        bool fieldParentUsed = false;
                        foreach (string s in usedIdentifiersOverride)
                        {
                            if (s.StartsWith(identifierPrefix))
                            {
                                fieldParentUsed = true;
                                break;
                            }
                        }
                        if (!fieldParentUsed)
                        {
                            Core.VisitedRelations.Remove(uniqueRelationName);
                            continue;
                        }
                    }

                    // only recurse if identifiers of the related table are used
                    if (!Core.LlPrintIsFieldUsed(identifierPrefix + "*") && !Core.LlPrintIsVariableUsed(identifierPrefix + "*"))
                    {
                        Core.VisitedRelations.Remove(uniqueRelationName);
                        continue;
                    }

                    // The parent table is fetched here so that its schema row is available as a
                    // fallback, and it is disposed when this branch ends.
                    using(DisposableTable linkedTable = DisposableTable.GetDisposableTable(dataSource.GetTable(tableRelation.ParentTableName)))
                    {
                        if (linkedTable != null)
                        {
                            ITableRow linkedRow;

                            if (crossProviderTableRelation != null)
                            {
                                // A cross-provider relation resolves the parent itself; other
                                // relations ask the row.
                                linkedRow = crossProviderTableRelation.ResolveParentRow(row);
                            }
                            else
                            {
                                linkedRow = row.GetParentRow(tableRelation);
                            }
                            // When no parent row exists, the table's schema row is used so the
                            // parent identifiers are still declared. That row is not disposed
                            // here.
                            bool disposalRequired = true;
                            if(linkedRow == null)
                            {
                                linkedRow = linkedTable.SchemaRow;
                                disposalRequired = false;
                            }
                            try
                            {
                                // Along a path, the next level gets BaseIdentifiers only when it
                                // reaches the end of the path, and ParentIdentifiers before that.
                                // With a path of length 2, depth 0 follows path[0], and depth 1
                                // follows path[1] and declares only that final table's columns.
                                // RowModeField is carried down in both cases.
                                if (parentPath != null)
                                {
                                    DefineData(dataSource, linkedRow, level, identifierPrefix, recursionLevel + 1, (recursionLevel + 1 == parentPath.Length ? DataDefinitionModes.BaseIdentifiers : DataDefinitionModes.ParentIdentifiers) | (flags & DataDefinitionModes.RowModeField), parentPath, usedIdentifiersOverride);
                                    return;
                                }
                                else
                                {
                                    // Without a path, every matching parent declares its own
                                    // columns and keeps walking upward.
                                    DefineData(dataSource, linkedRow, level, identifierPrefix, recursionLevel + 1, DataDefinitionModes.BaseIdentifiers | DataDefinitionModes.ParentIdentifiers | (flags & DataDefinitionModes.RowModeField), null, usedIdentifiersOverride);
                                }
                            }
                            finally
                            {
                                // Parent rows that were actually resolved are disposed in finally,
                                // so they are released even if the recursion throws.
                                if (disposalRequired && linkedRow is IDisposable)
                                {
                                    ((IDisposable)linkedRow).Dispose();
                                }
                            }
                        }
                    }
                    
                    // The mark is removed after the branch so another branch can follow the same
                    // relation.
                    Core.VisitedRelations.Remove(uniqueRelationName);
                }
            }
        }
        #endregion

        #region protected init methods

        /// <summary>
        /// Prepares a print run by setting the preview temp path, validating web export settings,
        /// completing the project file name and optionally showing the file dialog. The chosen name
        /// is left in Core.FileNamePendingPrint, and the provider's relations and tables are stored
        /// for DefineData.
        /// </summary>
        protected void InitPrintingFromRelationalDataSource(IDataProvider dataSource, string projectFile, bool showFileSelect, LlPrintMode printMode, string dialogTitle, string tempPath, LlProject projectType)
        {
            // For an export whose target is "PRV" and that has an export path set, that path
            // replaces tempPath.
            if(ExportOptions.Contains(LlExportOption.ExportPath) &&  ExportOptions.Contains(LlExportOption.ExportTarget) && printMode == (LlPrintMode.Export) && this.ExportOptions[LlExportOption.ExportTarget] == "PRV")
            {
                tempPath = ExportOptions[LlExportOption.ExportPath];
            }
            
            if (tempPath != null)
                Core.LlPreviewSetTempPath(tempPath);

            if (printMode == LlPrintMode.PreviewControl)
            {
                // Incremental preview is switched off when there is no preview control.
                // PrintLabelFromRelationalDataSource saves the value first and restores it
                // afterwards.
                if (this.PreviewControl == null)
                {
                    this.IncrementalPreview = false;
                }

                // A WinForms PrintPreviewControl's previous document is disposed before a new one
                // is produced.
                PrintPreviewControl previewControl = this.PreviewControl as PrintPreviewControl;
                if(previewControl != null && previewControl.Document != null)
                {
                    previewControl.Document.Dispose();
                }
            }

            // In a web app an export needs a destination. If there are no export options, no
            // DefinePrintOptions handler and the job options are not export or triggered options,
            // the method throws.
            if (!(Core.Options is ExportPrintJobOptions) && !(Core.Options is TriggeredPrintJobOptions) && IsRunningInWebApp() && printMode == LlPrintMode.Export && this.ExportOptions.Count == 0 && this.DefinePrintOptions == null)
            {
                throw new LL_NoDestination_Exception("No destination error - make sure to add \"Export.File\", \"Export.Target\" and \"Export.Path\" to the ExportOptions enumeration!");
            }

            // A bare name with no extension gets the project extension for its type, for example
            // "invoice" becomes "invoice." plus the List project extension. Repository IDs are
            // left as they are.
            if (!LlCore.IsRepositoryID(projectFile) && !string.IsNullOrEmpty(projectFile) && string.IsNullOrEmpty(Path.GetExtension(projectFile)))
            {
                switch (projectType)
                {
                    case LlProject.List:
                        projectFile = string.Format("{0}.{1}", projectFile, this.FileExtensions.GetFileExtension(LlProject.List, LlFileType.Project));
                        break;
                    case LlProject.Label:
                        projectFile = string.Format("{0}.{1}", projectFile, this.FileExtensions.GetFileExtension(LlProject.Label, LlFileType.Project));
                        break;
                    case LlProject.Card:
                        projectFile = string.Format("{0}.{1}", projectFile, this.FileExtensions.GetFileExtension(LlProject.Card, LlFileType.Project));
                        break;
                    default:
                        // Any projectType other than List, Label or Card cannot be given an
                        // extension and throws.
                        throw new LL_No_Project_Exception(string.Format("Unknown project type to get extension ({0})!", projectType.ToString()));
                }
            }

            string retvalFilename = projectFile;

            if (showFileSelect && !IsRunningInWebApp())
            {
                // The dialog may change retvalFilename through ref, and the SaveFilename event
                // then receives the result.
                Core.LlSelectFileDlgTitleEx(Core.GetActiveWindow(), dialogTitle, projectType, ref retvalFilename);
                if(SaveFilename != null)
                    OnSaveFilename(new SaveFilenameEventArgs(retvalFilename, false));

            }

            // Callers read the chosen project name back from here.
            Core.FileNamePendingPrint = retvalFilename;

            // A web app shows no dialog, so an empty name cannot be filled in and throws.
            if (IsRunningInWebApp() && string.IsNullOrEmpty(retvalFilename))
            {
                throw new LL_CfgNotFound_Exception("Make sure to set the AutoProjectFile property to the project of your choice!");
            }

            // DefineData reads these fields, so they must be set before any data is defined.
            this._relationsOfCurrentProvider = dataSource.Relations;
            this._tablesOfCurrentProvider = dataSource.Tables;
        }

        /// <summary>
        /// Prints the root table record by record. It declares the data structure, starts the job,
        /// applies print options and copies, and calls DefineData and LlPrint for each row with
        /// progress reporting. It then ends the job and shows or hands over the preview file.
        /// </summary>
        protected virtual void PrintLabelFromRelationalDataSource(IDataProvider dataSource, string projectFile, bool showFileSelect, LlPrintMode printMode, LlBoxType boxType, IntPtr windowHandle, string dialogTitle, bool showPrintOptions, string tempPath, LlProject projectType)
        {
            if (dataSource.Tables.Count <= 0)
            {
                throw new LL_NoData_Exception(Core.LoadString(33527));
            }

            // Job options on Core, when present, override the file, dialog, destination and box
            // arguments.
            if (Core.Options != null)
            {
                projectFile = Core.Options.ProjectFile;
                showFileSelect = Core.Options.ShowFileSelect;
                showPrintOptions = Core.Options.ShowPrintOptions;
                printMode = Core.Options.Destination;
                boxType = Core.Options.BoxType;
            }

            if (printMode == LlPrintMode.PreviewControl)
            {
                ListLabelPreviewControl llPreviewControl = this.PreviewControl as ListLabelPreviewControl;
                if(llPreviewControl != null && !string.IsNullOrEmpty(llPreviewControl.FileName))
                {
                    // The preview control's old file name is cleared before a new preview is
                    // produced.
                    llPreviewControl.FileName = string.Empty;
                }
            }
            
			// The preview flag can still change if the print options dialog picks a different
			// destination.
			bool preview = (printMode == LlPrintMode.Preview);
			// The setting is saved here because InitPrintingFromRelationalDataSource may switch it
			// off.
			bool incrementalPreview = this.IncrementalPreview;

		    int totalCount = 0;

			InitPrintingFromRelationalDataSource(dataSource, projectFile, showFileSelect, printMode, dialogTitle, tempPath, projectType);
			// The project name is read back because the file dialog may have changed it.
			projectFile = Core.FileNamePendingPrint;

		    DisposableTable table = null;
            // Only a table obtained through GetTable is disposed here; the provider's own first
            // table is not.
            bool disposalRequired = false;

		    try
		    {
                if (string.IsNullOrEmpty(this.DataMember))
			    {
			        table = DisposableTable.GetDisposableTable(_tablesOfCurrentProvider[0]);
			    }
			    else
			    {
			        table = DisposableTable.GetDisposableTable(dataSource.GetTable(this.DataMember));
			        disposalRequired = true;
			    }

			    if (table == null)
			    {
			        throw new LL_BadDatabaseStructure_Exception("DataMember table not found in datasource or no table exists at all.");
			    }

			    if (this.DrilldownAvailable)
				    InitDrillDown();

				this.InitReportParameterPrinting();

				// clean up fields/variables
				this.CleanUpDataStructure();

				// associate table
				Core.LlDbAddTable(table.TableName, GetOptionsForTable(table.Table));

				// Define sort orders for the table
				DefineSortOrders(table.Table);

				LlBoxType actualBoxType = boxType;

				// In a web app no progress box is shown.
				if (IsRunningInWebApp())
				{
					actualBoxType = LlBoxType.None;
				}

				// The first row, or the schema row of an empty table, declares the data structure
				// before the job starts.
				using(var rowEnum = table.Rows.GetEnumerator())
                {
				    if (rowEnum != null && rowEnum.MoveNext())
				    {
				        using (var t = new DisposableTableRow(rowEnum.Current))
				            DefineData(dataSource, t, -1);
				    }
				    else
				    {
				        // table empty - try to use schema row
				        try
				        {
				            DefineData(dataSource, table.SchemaRow, -1);
				        }
				        catch (NotImplementedException ex)
				        {
				            // The table is disposed before the wrapping exception is thrown.
				            if(disposalRequired)
                                DisposableTable.TryDispose(ref table);
				            throw new LL_NoData_Exception("No data found and SchemaRow not supported by DataSource", ex);
				        }
				    }
				}
			    
                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(true));
                // The job starts here; print options, export settings and the preview file name
                // are only read after this call.
                Core.LlPrintWithBoxStart(projectType, Core.FileNamePendingPrint, printMode, actualBoxType, Core.GetActiveWindow(), dialogTitle);
				
				OnDefinePrintOptions(EventArgs.Empty);

				// Export settings apply to the export and both preview modes.
				if (printMode == LlPrintMode.Export || printMode == LlPrintMode.Preview || printMode == LlPrintMode.PreviewControl)
					 this.SetExportOptions(printMode);

				string previewFileName = Core.LlGetOptionString(LlOptionString.PreviewFileName);

				int copies = Core.LlPrintGetOption(LlPrintOption.Copies);

			    string fixedExportFormat = null;
			    bool forceHeadlessOperation = false;
                // Designer-started jobs may fix the export format and suppress dialogs. Triggered
                // jobs always run without dialogs and pass their export path and file to the
                // export extension.
                if (Core.Options is DesignerPrintJobOptions)
			    {
			        fixedExportFormat = (Core.Options as DesignerPrintJobOptions).FixedExportFormat;
			        forceHeadlessOperation = (Core.Options as DesignerPrintJobOptions).SuppressDialog;
			    }
                else if (Core.Options is TriggeredPrintJobOptions)
                {
                    var triggeredOptions = Core.Options as TriggeredPrintJobOptions;
                    fixedExportFormat = triggeredOptions.ExportFormat;
                    forceHeadlessOperation = true;
                    Core.LlXSetParameter(LlExtensionType.Export, fixedExportFormat, "Export.Path", triggeredOptions.ExportPath);
                    Core.LlXSetParameter(LlExtensionType.Export, fixedExportFormat, "Export.File", triggeredOptions.ExportFile);
                    Core.LlXSetParameter(LlExtensionType.Export, fixedExportFormat, "Export.Quiet", "1");
                    Core.LlSetOption(259, 1);
                }
			    
			    if (!string.IsNullOrEmpty(fixedExportFormat))
			    {
			        Core.LlPrintSetOptionString(LlPrintOptionString.Export, fixedExportFormat);
			    }

			    // The options dialog can change the copy count and, except in PreviewControl mode,
			    // whether output goes to preview.
			    if (!forceHeadlessOperation)
			    {
			        if (showPrintOptions && !IsRunningInWebApp())
			        {
			            Core.LlPrintOptionsDialog(Core.GetActiveWindow(), dialogTitle);
			            copies = Core.LlPrintGetOption(LlPrintOption.Copies);
			            if (printMode != LlPrintMode.PreviewControl)
			                preview = Core.LlPrintGetOption(LlPrintOption.Dialog_Destination) == DialogDestinationPreview;
			        }
			    }

			    // Without hardware copies, the engine's copy count is set to 1 and the inner loop
			    // below repeats each record `copies` times. With hardware copies, the loop runs
			    // once and the engine keeps its own count.
			    if (!this.UseHardwareCopiesForLabels)
				{
					// copies. LL will handle copies internally properly
					Core.LlPrintSetOption(LlPrintOption.Copies, 1);
				}
				else
				{
					copies = 1;
				}

				// get parameters from print job controller
				string printerName = string.Empty;
				string paperFormat = string.Empty;
				Core.LlPrintGetPrinterInfo(ref printerName, ref paperFormat);

				// if we have no dialog title, set it to the printer name
				string _dialogTitle;
				// An empty dialog title falls back to the printer name reported by the job.
				if (string.IsNullOrEmpty(dialogTitle))
				{
					_dialogTitle = printerName;
				}
				else
				{
					_dialogTitle = dialogTitle;
				}

                // Without a count, the box shows 0 and no percentage is computed per record.
                if (!table.SupportsCount)
                    Core.LlPrintSetBoxText(_dialogTitle, 0);
                else
					totalCount = table.Count; // count total number of records

				// check if we have a sort order
				string sortOrder = Core.LlPrintDbGetCurrentTableSortOrder();
				// A sort order chosen in the project is applied to the table before rows are
				// enumerated.
				if (!string.IsNullOrEmpty(sortOrder))
                    table.ApplySort(sortOrder);

			    // The rows are enumerated again, after sorting, for the actual print.
			    using (var rowEnum = table.Rows.GetEnumerator())
			    {
                    if (rowEnum != null && rowEnum.MoveNext())
			        {
			            int count = 0;
                        int lastPercentage = -1;
			            do
			            {
			                using (var disposableRow = new DisposableTableRow(rowEnum.Current))
			                {
			                    DefineData(dataSource, disposableRow, -1);
			                }

			                if (table.SupportsCount)
			                {
			                    // count is taken before it is incremented, so 4 rows report 0, 25,
			                    // 50 and 75. The final 100 is sent after the loop.
			                    int percentage = Convert.ToInt32(((double) count/(double) totalCount)*100.0);

			                    if (NotifyProgress != null)
			                    {
			                        var eventArgs = new NotifyProgressEventArgs(ref _dialogTitle, percentage,
			                            NotifyProgressEventType.PrintProgress);
			                        OnNotifyProgress(eventArgs);
			                    }

			                    // The box text is updated only when the rounded percentage
			                    // changes.
			                    if (percentage != lastPercentage)
			                    {
			                        Core.LlPrintSetBoxText(_dialogTitle, percentage);
			                        lastPercentage = percentage;
			                    }
			                }

			                OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));

                            try
                            { 
                            // Each copy of the record is printed only while the page index has not
                            // passed the last page.
                            for (int i = 0; i < copies && Core.LlPrintGetOption(LlPrintOption.PageIndex) <= Core.LlPrintGetOption(LlPrintOption.LastPage); i++)
                            {
                                // A false result from LlPrint sends the same record again after
                                // AutoDefineNewPage is raised, until LlPrint returns true.
                                while (!Core.LlPrint())
                                {
                                    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(false));
                                }
                            }
                            }
                            catch(LL_CannotCreateTempFile_Exception)
                            {
                                // The table is disposed, and the failure is rethrown with a
                                // message about file rights, without the original exception.
                                if(disposalRequired)
                                    DisposableTable.TryDispose(ref table);
                                throw new LL_CannotCreateTempFile_Exception("No sufficient rights to create a file. When printing to export, make sure you have assigned sufficient rights to Export.Path and Export.File");
                            }

                            // Once the last page is passed, no further rows are printed. When
                            // AutoDestination is PreviewControl, the job is aborted first.
                            if (Core.LlPrintGetOption(LlPrintOption.PageIndex) > Core.LlPrintGetOption(LlPrintOption.LastPage))
			                {
			                    if (Core != null && AutoDestination == LlPrintMode.PreviewControl)
			                    {
			                        Core.LlPrintAbort();
			                        break;
			                    }
                                break;
			                }

			            count++;
			            } while (rowEnum.MoveNext());
			        }
			    }

			    if (disposalRequired)
                    DisposableTable.TryDispose(ref table);

				// progress
				if (NotifyProgress != null)
				{
					// Progress handlers get a final 100 once all rows are done.
					var eventArgs = new NotifyProgressEventArgs(ref _dialogTitle, 100, NotifyProgressEventType.PrintProgress);
					OnNotifyProgress(eventArgs);
				}

				Core.LlPrintEnd(0);

				// Without a preview name from the job, the project name with a .ll extension is
				// used, so "invoice.lst" becomes "invoice.ll".
				if (string.IsNullOrEmpty(previewFileName))
					previewFileName = Path.ChangeExtension(projectFile, ".ll");

			    // A temp path moves the preview file into that directory, keeping the file name.
			    if (!string.IsNullOrEmpty(tempPath))
			    {
			        string file = Path.GetFileName(previewFileName);
                    previewFileName = Path.Combine(tempPath, file);
			    }

                // A plain preview is displayed and its files are then deleted.
                if (preview)
                {
                    Core.LlPreviewDisplay(previewFileName, tempPath, Core.GetActiveWindow());
                    Core.LlPreviewDeleteFiles(previewFileName, tempPath);
                }

                // A finished preview file is handed to whichever preview control type is attached,
                // unless incremental preview is on.
                if (printMode == LlPrintMode.PreviewControl && !this.IncrementalPreview)
				{
                    // restore incremental preview setting
                    this.IncrementalPreview = incrementalPreview;

                    if (this.PreviewControl != null)
					{
						PrintPreviewControl ppc = this.PreviewControl as PrintPreviewControl;
						if (ppc != null)
						{
                            // The WinForms control receives a new document built from the preview
                            // file.
                            ppc.Document = new ListLabelDocument(new PreviewFile(previewFileName, true));
						}
                        
                        PrintPreviewDialog previewDialog = this.PreviewControl as PrintPreviewDialog;
                        if (previewDialog != null)
						{
                            previewDialog.Document = new ListLabelDocument(new PreviewFile(previewFileName, true));                                           
                        }
                        
                        ListLabelDocument document = this.PreviewControl as ListLabelDocument;
						if (document != null)
						{
							document.PreviewFile = new PreviewFile(previewFileName, true);
						}

                        ListLabelPreviewControl listLabelPreviewControl = this.PreviewControl as ListLabelPreviewControl;
                        if(listLabelPreviewControl != null)
                        {
                            // A ListLabelPreviewControl just loads the file by name.
                            listLabelPreviewControl.FileName = previewFileName;
                        }
					}
				}
            }
            finally
            {
                if (disposalRequired)
                    DisposableTable.TryDispose(ref table);
            }
            
        }

        /// <summary>
        /// Opens the designer on the provider's data. It declares the root table, sort orders and
        /// optionally delayed relations and fields, unless a DefineDatastructure handler marks the
        /// work as handled. It then runs the layout designer, with an optional in-designer preview.
        /// </summary>
        protected virtual void DesignLabelFromRelationalDataSource(IDataProvider dataSource, string designerTitle, LlProject projectType, string projectFile, bool showFileSelect)
        {
            if(IsRunningInWebApp())
            {
                throw new LL_NoWebDesigner_Exception("The Designer is not available in web applications. Make sure to deploy predefined projects or a Winforms application for design.");
            }

            if (dataSource.Tables.Count <= 0)
            {
                throw new LL_NoData_Exception(Core.LoadString(33527));
            }

            AddNativeAggregateFunction(dataSource);
            
            // A handler that sets Handled skips both the automatic relation definitions and the
            // field definitions below.
            DefineDatastructureEventArgs args= new DefineDatastructureEventArgs(Core, dataSource, true);

            if (DefineDatastructure != null)
                DefineDatastructure(this, args);

			this._relationsOfCurrentProvider = dataSource.Relations;
			this._tablesOfCurrentProvider = dataSource.Tables;

			string retvalFilename = projectFile;
			
			// In WebDesignerMode the file dialog and the SaveFilename event are skipped.
			if (!this.WebDesignerMode)
			{
				 if(showFileSelect)
                    Core.LlSelectFileDlgTitleEx(Core.GetActiveWindow(), designerTitle, projectType, ref retvalFilename);

                 if (SaveFilename != null)
                     OnSaveFilename(new SaveFilenameEventArgs(retvalFilename, false));
			}

            DisposableTable table = null;
            bool disposalRequired = false;

            try
		    {
                if (string.IsNullOrEmpty(this.DataMember))
			    {
			        table = DisposableTable.GetDisposableTable(_tablesOfCurrentProvider[0]);
			    }
			    else
			    {
			        table = DisposableTable.GetDisposableTable(dataSource.GetTable(this.DataMember));
			        disposalRequired = true;
			    }

			    if (table == null)
			    {
			        throw new LL_BadDatabaseStructure_Exception("DataMember table not found in datasource or no table exists at all.");
			    }

			    if (this.DrilldownAvailable)
				    InitDrillDown();

				this.InitReportParameterPrinting();

				// clean up fields/variables
				this.CleanUpDataStructure();

				this.FillTableAdapters();

			    // associate table
			    var tableOptions = GetOptionsForTable(table.Table);
			    
                Core.LlDbAddTable(table.TableName, tableOptions);
				// PassedTables records registered tables, and the delayed relations loop below
				// uses it.
				Core.PassedTables.Add(table.TableName);

				// Define sort orders
                this.DefineSortOrders(table.Table);

			    if (!args.Handled)
			    {
                    // define related tables (delayed loading)
                    if (DataBindingMode == DataBindingMode.DelayLoad)
                    {
                        // DefineRelatedTables fills DelayedRelations. A relation is then defined
                        // only when both its parent and child tables were registered.
                        Core.DelayedRelations.Clear();
                        Core.RootTables.Clear();
                        DefineRelatedTables(dataSource, table.TableName);

                        foreach (ITableRelation rel in Core.DelayedRelations)
                        {
                            if (Core.PassedTables.Contains(rel.ParentTableName) && Core.PassedTables.Contains(rel.ChildTableName))
                                DefineRelationIfNotExisting(rel);
                        }
                    }

                    // define data fields
                    using (var rowEnum = table.Rows.GetEnumerator())
				    {
				        // As when printing, the first row, or the schema row of an empty table,
				        // declares the fields.
				        if (rowEnum != null && rowEnum.MoveNext())
				        {
				            using (var t = new DisposableTableRow(rowEnum.Current))
				                DefineData(dataSource, t, -1);
				        }
				        else
				        {
                            // table empty - try to use schema row
				            try
				            {
				                DefineData(dataSource, table.SchemaRow, -1);
				            }
				            catch (NotImplementedException ex)
				            {
				                if (disposalRequired)
				                    DisposableTable.TryDispose(ref table);
                                throw new LL_NoData_Exception("No data found and SchemaRow not supported by DataSource", ex);
				            }
				        }
				    }
                }
            }
            finally
            {
                if (disposalRequired)
			        DisposableTable.TryDispose(ref table);
            }

		    OnAutoDefineNewPage(new AutoDefineNewPageEventArgs(true));

            // The FileAlsoNew flag is cleared from projectType before the designer is opened.
            projectType &= ~LlProject.FileAlsoNew;

            object obj = null;

            // For the in-designer preview, the preview control is replaced for the designer run
            // and the designer preview, export and single-threaded options are set. The print job
            // handler is attached.
            if (this.AutoDesignerPreview)
            {
                obj = this.PreviewControl;
                this.PreviewControl = "LLDesignerPreview";
                Core.LlSetOption(LlOption.DesignerPreviewParameter, 1);
                Core.LlSetOption(LlOption.DesignerExportParameter, 1);
                Core.LlSetOption(LlOption.DesignerPrintSingleThreaded, 1);
                this.DesignerPrintJob += AutoDesignerPrintJobHandler;
            }
            	
            try
            {
                Core.LlDefineLayout(Core.GetActiveWindow(), designerTitle, projectType, retvalFilename);
            }
            finally
            {
                // The previous preview control and handler are restored only when
                // InplaceDesignerHandle is zero.
                if(AutoDesignerPreview && InplaceDesignerHandle == IntPtr.Zero)
                {
                    this.PreviewControl = obj;
                    this.DesignerPrintJob -= AutoDesignerPrintJobHandler;
                }
            }
        }

        /// <summary>
        /// Calls each adapter's Fill method through reflection. Its argument is the DataSource
        /// property named after the adapter type without "TableAdapter", so an OrdersTableAdapter
        /// fills DataSource.Orders.
        /// </summary>
        private void FillTableAdapters()
		{
			if(TableAdapters != null)
			{
				foreach (var adapter in TableAdapters)
				{
					var fillMethod = adapter.GetType().GetMethod("Fill");
					var tableName = adapter.GetType().Name.Replace("TableAdapter","");
					fillMethod.Invoke(adapter, new[]{ DataSource.GetType().GetProperty(tableName).GetValue(DataSource, null) });
				}
			}
		}
        #endregion
	}
}
