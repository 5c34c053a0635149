/*
 * Exposes settings of this component as properties, most of which read and write options held by
 * Core rather than fields here, so each getter returns Core's current value. Boolean options are
 * written as 1 or 0 through Convert.ToInt32. The data-binding part keeps the data source and the
 * settings for automatic printing. Assigning DataSource rebuilds the data provider and tells Core
 * how thread-safe that provider is. The drilldown and designer print-job handlers answer Core
 * events and run each job's worker on its own STA thread unless ForceSingleThread is set.
 * Drilldown workers are kept in a table keyed by a rising job id and guarded by a lock on that
 * table.
 */
using evrilix.ListLabel23.DataProviders;
using evrilix.ListLabel23.DesignerExtensions;
using evrilix.ListLabel23.Repository;
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Threading;

namespace evrilix.ListLabel23
{
    public partial class ListLabel : Component, IDesignerFunctionEnumeration, IDesignerObjectEnumeration
    {
        /// 
        /// Export options hashtable.
        /// 
        [Browsable(false)]
        [LlCategory("Data")]
        [Description("Export options hashtable.")]
        public ListLabelExportOptions ExportOptions
        {
            // Held in a field, not in Core, so this returns exactly what was last assigned, null
            // included.
            get { return this._exportOptions; }
            set { this._exportOptions = value; }
        }

        /// 
        /// Allow to set/get the List & Label project parameters.
        /// 
        [Browsable(false)]
        [LlCategory("Data")]
        [Description("Allow to set/get the List & Label project parameters.")]
        public ProjectParameters ProjectParameters { get { return this._projectParameters; } }

        /// 
        /// Allows to set/get the List & Label file extensions.
        /// 
        [Browsable(false)]
        [LlCategory("Data")]
        [Description("Allows to set/get the List & Label file extensions.")]
        public FileExtensions FileExtensions { get { return this._fileExtensions; } }


        /// 
        /// Allows localization of database elements in the Designer.
        /// 
        [Browsable(false)]
        [LlCategory("Data")]
        [Description("Allows localization of database elements in the Designer.")]
        public IQueryableLocalizationDictionary Dictionary { get; private set; }

        /// 
        /// Switch on or off the live preview of the result.
        /// 
        /// 
        /// If set to True, a preview will be displayed as soon as the first page is printed.
        /// 
        [LlCategory("Designer"), Description("If set to True, a preview will be displayed as soon as the first page is printed."), DefaultValue(true)]
        public bool IncrementalPreview
        {
            // Reads back as true only when Core reports exactly 1, so any other value, even
            // another nonzero one, gives false; the other Boolean options below follow the same
            // rule.
            get { return Core.LlGetOption(LlOption.IncrementalPreview) == 1; }
            set
            {
                // The option is written first, and the preview control is then attached or
                // detached to match the new value. A PreviewControl of any other type, or a null
                // one, gets only the option change.
                Core.LlSetOption(LlOption.IncrementalPreview, Convert.ToInt32(value));
                if ((this.PreviewControl != null) && (this.PreviewControl is ListLabelPreviewControl))
                {
                    ListLabelPreviewControl previewControl = this.PreviewControl as ListLabelPreviewControl;
                    // True attaches the control at once, passing this component and 0; false
                    // detaches it.
                    if (value)
                        previewControl.Attach(this, 0); // attach it right away
                    else
                        previewControl.Detach();
                }
            }
        }

        /// 
        /// Internal object. Do no use!
        /// 
        [Browsable(false)]
        public ListLabelDesignerWorkspace DesignerWorkspace
        {
            get
            {
                // The workspace is created on first access and then reused, so later callers get
                // the same instance bound to this component.
                if (internalDesignerWorkspace == null)
                {
                    internalDesignerWorkspace = new ListLabelDesignerWorkspace(this);
                }
                return internalDesignerWorkspace;
            }
        }


        /// 
        /// Returns if the component is currently designing.
        /// 
        [Description("Returns if the component is currently designing.")]
        [Browsable(false)]
        public bool IsDesigning
        {
            // OpenDesigners is a count, so this is true while at least one designer is open and
            // false at zero.
            get { return OpenDesigners > 0; }
        }


        /// 
        /// This property can be used to control the data binding mode.
        /// 
        public DataBindingMode DataBindingMode
        {
            get { return this._databindingMode; }
            set
            {
                // The mode is stored before Core is updated, so the getter returns whatever mode
                // was set. Only DelayLoad is passed on, as raw option 309 set to 1; every other
                // mode sets that option to zero.
                this._databindingMode = value;
                if (value == DataBindingMode.DelayLoad)
                {
                    Core.LlSetOption(309, new IntPtr(1));
                }
                else
                {
                    Core.LlSetOption(309, IntPtr.Zero);
                }
            }
        }


        /// <summary>
        /// Only stored here; it is hidden from the property grid and kept out of designer code
        /// serialization.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public IntPtr InplaceDesignerHandle { get; set; }


        /// 
        /// Determines the used expression mode.
        /// 
        [DefaultValue(LlNewExpressions.Formula),
        LlCategory("Designer"), Description("Determines the used expression mode."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public LlNewExpressions NewExpressions
        {
            // The raw integer from Core is cast straight to the enum, so a value with no matching
            // member comes back unchanged rather than failing.
            get { return (LlNewExpressions)this.Core.LlGetOption(LlOption.NewExpressions); }
            set { this.Core.LlSetOption(LlOption.NewExpressions, (Int32)value); }
        }

        /// 
        /// When using justified text the spacing between the individual characters can be varied. This yields a more harmonic justification.
        /// 
        [DefaultValue(false),
        LlCategory("Print"), Description("When using justified text the spacing between the individual characters can be varied. This yields a more harmonic justification."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean InterCharSpacing
        {
            get { return Core.LlGetOption(LlOption.InterCharSpacing) == 1; }
            set { Core.LlSetOption(LlOption.InterCharSpacing, Convert.ToInt32(value)); }
        }

        /// 
        /// Causes a line break in the Designer.
        /// 
        [DefaultValue(3),
        LlCategory("Representation Codes"), Description("Character code of the character that represents a 'line break lock' in the Designer. This value might have to be set when using foreign languages or character sets."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Int32 LockNextChar
        {
            // The character code goes to Core unchanged. Like PhantomSpace, Tab and TextQuote, it
            // is a plain integer with no range check in this file.
            get { return Core.LlGetOption(LlOption.LockNextCharRepresentationCode); }
            set { Core.LlSetOption(LlOption.LockNextCharRepresentationCode, value); }
        }

        /// 
        /// Highest possible version or RTF.
        /// 0x0201, 0x01FF, 0x0200: Version 2.0
        /// 0x0101, 0x0100: Version1
        /// 
        [LlCategory("Print"), Description("The Windows RTF control is used. As there are different versions of this control, List & Label has to know which version to use. With this property you provide the maximum version number for List & Label to use.\nHEX0100: Version 1.0\nHEX0200: Version 2.0\n"), EditorBrowsable(EditorBrowsableState.Advanced)]
        public Int32 MaxRTFVersion
        {
            // The getter reads Core, while the setter only stores _maxRTFVersion. A new value
            // therefore shows here only after the Language setter has passed it on to Core.
            get { return Core.LlGetOption(LlOption.MaxRtfVersion); }
            set
            {
                // Only the thread that created the component can change the value; an assignment
                // from any other thread is dropped without an error.
                if (GetCurrentThreadId() == this._creatingThreadId)
                {
                    this._maxRTFVersion = value;
                    // Assigning Language to itself runs the Language setter again, which is the
                    // step that applies the stored _maxRTFVersion.
                    this.Language = this.Language; // switch language and setting of MaxRTFVersion value
                }
            }
        }

        /// 
        /// Sets the smallest length unit.
        /// 
        [DefaultValue(LlUnits.SysDefault),
        LlCategory("Print"), Description("Sets the smallest length unit.")]
        public LlUnits Unit
        {
            // Stored as the enum's integer value and cast back on read, like NewExpressions,
            // StorageSystem, TableColoring and TabStops.
            get { return (LlUnits)Core.LlGetOption(LlOption.Units); }
            set { Core.LlSetOption(LlOption.Units, (Int32)value); }
        }

        /// 
        /// Suppress spooler supervision.
        /// 
        [DefaultValue(false),
        LlCategory("Print"), Description("Suppress spooler supervision for print out."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean NoPrintJobSupervision
        {
            get { return Core.LlGetOption(LlOption.NoPrintJobSupervision) == 1; }
            set { Core.LlSetOption(LlOption.NoPrintJobSupervision, Convert.ToInt32(value)); }
        }

        /// 
        /// If a LlProject.List typed project is loaded, a check for a table is usually performed. If this option is set to TRUE, the check is ommited.
        /// 
        [DefaultValue(true),
        LlCategory("Print"), Description("If a LlProject.List typed project is loaded, a check for a table is usually performed. If this option is set to TRUE, the check is ommited."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean NoNoTableCheck
        {
            get { return Core.LlGetOption(LlOption.NoNoTableCheck) == 1; }
            set { Core.LlSetOption(LlOption.NoNoTableCheck, Convert.ToInt32(value)); }
        }

        /// 
        /// List & Label usually checks all function parameters for validity. You may switch off this check by setting this property to TRUE. This can  provide a higher printing speed.
        /// 
        [DefaultValue(false),
        LlCategory("Print"), Description("List & Label usually checks all function parameters for validity. You may switch off this check by setting this property to TRUE. This can  provide a higher printing speed.")]
        public Boolean NoParameterCheck
        {
            get { return Core.LlGetOption(LlOption.NoParameterCheck) == 1; }
            set { Core.LlSetOption(LlOption.NoParameterCheck, Convert.ToInt32(value)); }
        }

        /// 
        /// Character code of the character used to mark possible phantom spaces.
        /// 
        [DefaultValue(2),
        LlCategory("Representation Codes"), Description("This option is used to select the representation character for the 'phantom space'. A 'phantom space' is used to mark the position in a word where a line break may occur. This value might have to be set when using foreign languages or character sets."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Int32 PhantomSpace
        {
            get { return Core.LlGetOption(LlOption.PhantomspaceRepresentationCode); }
            set { Core.LlSetOption(LlOption.PhantomspaceRepresentationCode, value); }
        }

        /// 
        /// Returns the preview window coordinates.
        /// 
        [DefaultValue(typeof(Rectangle), "-1,-1,1,1"),
        LlCategory("Preview"), Description("The dimension and position of the window at the last call of the preview."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Rectangle PreviewRectangle
        {
            get
            {
                // The four options hold left, top, width and height, so Core keeps a size, not a
                // right and bottom edge. For example, left 10 and width 300 cover x from 10 to
                // 310.
                var left = Core.LlGetOption(LlOption.Preview_RectLeft);
                var top = Core.LlGetOption(LlOption.Preview_RectTop);
                var width = Core.LlGetOption(LlOption.Preview_RectWidth);
                var height = Core.LlGetOption(LlOption.Preview_RectHeight);
                return new Rectangle(left, top, width, height);
            }
            set
            {
                // Written as four separate options in the same order. A rectangle (10, 20, 300,
                // 200) sets left 10, top 20, width 300 and height 200.
                Core.LlSetOption(LlOption.Preview_RectLeft, value.Left);
                Core.LlSetOption(LlOption.Preview_RectTop, value.Top);
                Core.LlSetOption(LlOption.Preview_RectWidth, value.Width);
                Core.LlSetOption(LlOption.Preview_RectHeight, value.Height);
            }
        }

        /// 
        /// Preview zoom factor of real data.
        /// 
        [DefaultValue(100),
        LlCategory("Preview"), Description("Initial real data preview zoom factor in percents.")]
        public Int32 PreviewZoom
        {
            // A percentage passed through unchanged, so 100 means unscaled and 50 half size; no
            // range is enforced here.
            get { return Core.LlGetOption(LlOption.Preview_Zoom_Percent); }
            set { Core.LlSetOption(LlOption.Preview_Zoom_Percent, value); }
        }

        /// 
        /// If set to TRUE, fields and variables are ordered alphabetically in the selection dialogs.
        ///  
        [DefaultValue(true),
        LlCategory("Designer"), Description("Fields and variables are ordered alphabetically in the selection dialogs."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean SortVariables
        {
            get { return Core.LlGetOption(LlOption.SortVariables) == 1; }
            set { Core.LlSetOption(LlOption.SortVariables, Convert.ToInt32(value)); }
        }

        /// 
        /// Removes superfluous spaces in typed in text in the Designer.
        /// 
        [DefaultValue(true),
        LlCategory("Designer"), Description("If set to TRUE, multiple blanks in text are optimized. The property affects only texts created afterwards."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean SpaceOptimization
        {
            get { return Core.LlGetOption(LlOption.SpaceOptimization) == 1; }
            set { Core.LlSetOption(LlOption.SpaceOptimization, Convert.ToInt32(value)); }
        }

        /// 
        /// The storage methods for the project preview.
        /// 
        [DefaultValue(LlStorageSystem.SingleFile),
        LlCategory("Preview"), Description("Determines whether the uses the old (multiple files) or new (single file) method to store data for preview."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public LlStorageSystem StorageSystem
        {
            // The enum's integer value goes to Core as is; nothing here checks that Core accepts
            // it.
            get { return (LlStorageSystem)Core.LlGetOption(LlOption.StorageSystem); }
            set { Core.LlSetOption(LlOption.StorageSystem, (Int32)value); }
        }

        /// 
        /// If set to TRUE, a 'page break' checkbox is shown in the object editors in the Designer.
        /// 
        [DefaultValue(true),
        LlCategory("Designer"), Description("Determines whether the 'page break' check box is shown and can be checked by the user."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean SupportPageBreak
        {
            get { return Core.LlGetOption(LlOption.SupportPagebreak) == 1; }
            set { Core.LlSetOption(LlOption.SupportPagebreak, Convert.ToInt32(value)); }
        }

        /// 
        /// Sets the table coloring mode.
        /// 
        [DefaultValue(LlTableColoring.ListLabel),
        LlCategory("Print"), Description("This property sets the table coloring mode.")]
        public LlTableColoring TableColoring
        {
            get { return (LlTableColoring)Core.LlGetOption(LlOption.TableColoring); }
            set { Core.LlSetOption(LlOption.TableColoring, (Int32)value); }
        }

        /// 
        /// Sets the representation character of a tab in the report project file.
        /// 
        [DefaultValue(247),
        LlCategory("Representation Codes"), Description("This property sets the char representing the tab."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Int32 Tab
        {
            get { return Core.LlGetOption(LlOption.TabRepresentationCode); }
            set { Core.LlSetOption(LlOption.TabRepresentationCode, value); }
        }

        /// 
        /// Determines what to do with tabulators in the report template.
        /// 
        [DefaultValue(LlTabStop.Delete),
        LlCategory("Designer"), Description("Determines what to do with tabulators."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public LlTabStop TabStops
        {
            get { return (LlTabStop)Core.LlGetOption(LlOption.TabStops); }
            set { Core.LlSetOption(LlOption.TabStops, (Int32)value); }
        }

        /// 
        /// The character code of the character which is used to embrace phrases in the project file.
        /// 
        [DefaultValue(1),
        LlCategory("Representation Codes"), Description("Sets the code of the character that is used to embrace text saved in the project file. Thus this character may not occur in the normal text.This value might have to be set when using foreign languages or character sets."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Int32 TextQuote
        {
            get { return Core.LlGetOption(LlOption.TextquoteRepresentationCode); }
            set { Core.LlSetOption(LlOption.TextquoteRepresentationCode, value); }
        }

        /// 
        /// Determines the used barcode width (algorithm or fix size).
        /// 
        [DefaultValue(false),
        LlCategory("Designer"), Description("If this Property is set to TRUE, the sizes of the barcode bars are printed according to the respective standard."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean UseBarcodeSizes
        {
            get { return Core.LlGetOption(LlOption.UseBarcodeSizes) == 1; }
            set { Core.LlSetOption(LlOption.UseBarcodeSizes, Convert.ToInt32(value)); }
        }

        /// 
        /// Determines whether table fields are used directly or via Chart API for charts.
        /// 
        [DefaultValue(false),
        LlCategory("Designer"), Description("If this Property is set to TRUE, the data is supplied to charting objects via the Chart-API. If set to NO, chart objects and table objects are sharing the same data."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean UseChartFields
        {
            get { return Core.LlGetOption(LlOption.UseChartFields) == 1; }
            set { Core.LlSetOption(LlOption.UseChartFields, Convert.ToInt32(value)); }
        }

        /// 
        /// Enables the host application to offer its own printer DC and override the printing managment in this way. .
        /// 
        [DefaultValue(false),
        LlCategory("Print"), Description("Enables the host application to offer its own printer DC and override the printing managment in this way. If this option is set to TRUE, the Hostprinter event is triggered."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean UseHostprinter
        {
            get { return Core.LlGetOption(LlOption.UseHostprinter) == 1; }
            set { Core.LlSetOption(LlOption.UseHostprinter, Convert.ToInt32(value)); }
        }

        /// 
        /// Determines whether variable and field names are cases sensitive or insensitive.
        /// 
        [DefaultValue(false),
        LlCategory("Designer"), Description("If set to TRUE, variable and field names are treated case sensitive.")]
        public Boolean VarsCaseSensitive
        {
            get { return Core.LlGetOption(LlOption.VarsCaseSensitive) == 1; }
            set { Core.LlSetOption(LlOption.VarsCaseSensitive, Convert.ToInt32(value)); }
        }

        /// 
        /// Determines whether invalid characters in variable or field names are transformed to valid underscore characters.
        /// 
        [DefaultValue(true),
        LlCategory("Designer"), Description("Symbol-characters in variable- and fieldnames are transformed automatically to underscores \"_\"."), EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
        public Boolean XlatVarNames
        {
            // Mapped like the other Boolean options: true becomes 1 and false becomes 0 for the
            // symbol-translation option.
            get { return Core.LlGetOption(LlOption.XlatVarnames) == 1; }
            set { Core.LlSetOption(LlOption.XlatVarnames, Convert.ToInt32(value)); }
        }


        /// <summary>
        /// An auto-property, so unlike its neighbours it is not passed to Core when set.
        /// </summary>
        [Browsable(false)]
        public Boolean UseHardwareCopiesForLabels
        {
            get;
            set;
        }

        public IRepository FileRepository
        {
            // The repository lives in a field, and Core receives it through SetFileRepository
            // rather than through an option.
            get { return this._fileRepository; }
            set
            {
                // The repository is write-once. After a non-null value is stored, any later
                // assignment throws InvalidOperationException, even one with null or the same
                // instance.
                if (this._fileRepository != null)
                {
                    throw new InvalidOperationException("A repository can only be set once.");
                }

                // Assigning null while no repository is set does nothing and leaves the setter
                // open for a later real repository.
                if (value != null)
                {
                    this._fileRepository = value;

                    {
                        // A repository that supports logging gets this component's Logger, with
                        // false as the second argument, before Core receives it.
                        ISupportsLogger sl = this._fileRepository as ISupportsLogger;
                        if (sl != null)
                        {
                            sl.SetLogger(this.Logger, false);
                        }
                    }

                    // Core gets the repository only after the field is set and the logger hookup
                    // is done.
                    this.Core.SetFileRepository(this._fileRepository);

                    // Logs the runtime type name of the repository, which may differ from the
                    // declared IRepository.
                    this.Logger.Debug(LogCategory.Net, "A file repository of type '{0}' has been assigned.", this._fileRepository.GetType().Name);
                }
            }
        }

        #region DataBinding

        [Browsable(false)]
        [DefaultValue(false)]
        [Description("Can be used to enable or disable drilldown.")]
        public Boolean DrilldownAvailable { get; set; }

        /// <summary>
        /// Lazily created: the setter accepts null, and the next read then makes a new empty list,
        /// so a read never returns null.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public List<Component> TableAdapters
        {
            get
            {
                if (this._tableAdapters == null)
                {
                    this._tableAdapters = new List<Component>();
                }
                return this._tableAdapters;
            }
            set { this._tableAdapters = value; }
        }

        [AttributeProvider(typeof(IListSource))]
        [DefaultValue(null)]
        [Description("The data source used for DataBinding.")]
        [LlCategory("Data")]
        public Object DataSource
        {
            // Returns the stored object as assigned, whatever the binding mode.
            get { return this.m_DataSource; }
            set
            {
                // The source is stored and the adapter list reset before the mode check. With
                // DataBindingMode.None, the source is kept, but no provider is built and the
                // earlier provider, data structure and filter-table cache stay as they were.
                this.m_DataSource = value;
                // Setting null here makes the next TableAdapters read return a new empty list,
                // dropping adapters gathered for the previous source.
                this.TableAdapters = null;

                if (this.DataBindingMode == DataBindingMode.None)
                {
                    return;
                }

                // clean up current datasource
                this.CleanUpDataStructure();

                // remove work data provider
                this._dataProvider = null;

                // clear the table cache
                this._tableCacheForTranslateFilterSyntax.Clear();

                // pass on new schema
                IDataProvider dataProvider = this.GetDataProvider();
                // _dataProvider was cleared just above, so when GetDataProvider returns null the
                // field stays null and the setup below is skipped.
                this._dataProvider = dataProvider;
                if (dataProvider != null)
                {
                    {
                        // A provider that accepts a parent object is linked to this component
                        // before it receives a logger or a threading setting.
                        ISupportsSetParentObject sspo = dataProvider as ISupportsSetParentObject;
                        if (sspo != null)
                            sspo.SetParentObject(this);
                    }

                    // Only the _logger field is checked; when it is null, the provider gets no
                    // logger, unlike the repository setter, which uses the Logger property.
                    ISupportsLogger sl = dataProvider as ISupportsLogger;
                    if (sl != null && this._logger != null)
                    {
                        sl.SetLogger(this._logger, false);
                    }

                    // IDataProvider supports setting LL parent object
                    ISupportsSetParentObject ispo = dataProvider as ISupportsSetParentObject;
                    if (ispo != null)
                        ispo.SetParentObject(this);

                    // ForceSingleThread sets the provider threadedness option to 0, whatever
                    // attribute the provider type carries.
                    if (this.ForceSingleThread)
                        Core.LlSetOption((int)LlOption.DataproviderThreadedness, 0);
                    else
                    {
                        DataProviderThreadSafeness threadSafeness = DataProviderThreadSafeness.None;
                        // Thread-safeness is read from DataProviderThreadSafenessAttribute on the
                        // provider type, including inherited attributes. With no attribute it
                        // stays None, and with several only the first one returned is used.
                        DataProviderThreadSafenessAttribute[] attribs = (DataProviderThreadSafenessAttribute[])dataProvider.GetType().GetCustomAttributes(typeof(DataProviderThreadSafenessAttribute), true);
                        if (attribs.Length > 0)
                            threadSafeness = attribs[0].DataProviderThreadSafeness;

                        // The enum's integer value is passed as the DataproviderThreadedness
                        // option, so Core's threading follows the provider's declared capability.
                        Core.LlSetOption((int)LlOption.DataproviderThreadedness, (Int32)threadSafeness);
                    }
                }
            }
        }

        [DefaultValue("")]
        [Description("The DataMember (TableName) used for DataBinding.")]
        [LlCategory("Data")]
        public String DataMember
        {
            // Plain storage; nothing in this file checks that the name matches a table of
            // DataSource.
            get { return this.m_DataMember; }
            set { this.m_DataMember = value; }
        }

        /// <summary>
        /// Only a reference is kept; nothing here opens, rewinds or disposes the stream.
        /// </summary>
        Stream m_AutoProjectStream;
        [Browsable(false)]
        public Stream AutoProjectStream
        {
            get { return this.m_AutoProjectStream; }
            set { this.m_AutoProjectStream = value; }
        }


        /// <summary>
        /// Kept by reference like AutoProjectStream, with no copying or ownership transfer.
        /// </summary>
        Stream m_AutoPrinterSettingsStream;
        [Browsable(false)]
        public Stream AutoPrinterSettingsStream
        {
            get { return this.m_AutoPrinterSettingsStream; }
            set { this.m_AutoPrinterSettingsStream = value; }
        }


        /// <summary>
        /// DefaultValue attributes on these properties only inform the designer; they do not set
        /// the stored field.
        /// </summary>
        [DefaultValue("")]
        [Description("Filename of the project file.")]
        [LlCategory("Data")]
        public String AutoProjectFile
        {
            get { return this.m_AutoProjectFile; }
            set { this.m_AutoProjectFile = value; }
        }


        /// <summary>
        /// Plain field storage with no check against the other auto settings.
        /// </summary>
        [DefaultValue(LlPrintMode.Export)]
        [Description("Sets the print destination for the databound mode.")]
        [LlCategory("Data")]
        public LlPrintMode AutoDestination
        {
            get { return this.m_AutoDestination; }
            set { this.m_AutoDestination = value; }
        }


        [DefaultValue("")]
        [Description("Sets the title for the printoptions dialog in databound mode.")]
        [LlCategory("Data")]
        public String AutoDialogTitle
        {
            get { return this.m_AutoDialogTitle; }
            set { this.m_AutoDialogTitle = value; }
        }


        [DefaultValue(LlBoxType.StandardAbort)]
        [Description("Sets the progress box type for the databound mode.")]
        [LlCategory("Data")]
        public LlBoxType AutoBoxType
        {
            get { return this.m_AutoBoxType; }
            set { this.m_AutoBoxType = value; }
        }


        [DefaultValue(LlAutoMasterMode.AsFields)]
        [Description("Sets the \"mode\" for the Master/Detail - print.")]
        [LlCategory("Data")]
        public LlAutoMasterMode AutoMasterMode
        {
            get { return this.m_AutoMasterMode; }
            set { this.m_AutoMasterMode = value; }
        }

        /// <summary>
        /// Handed to each drilldown worker as its completion callback. It takes the same lock as
        /// every other access to drillDownWorker, so it can run on the worker's own thread while
        /// Core events arrive.
        /// </summary>
        void DrillDownJobFinished(Int32 jobId)
        {
            lock (drillDownWorker)
            {
                drillDownWorker.Remove(jobId);
            }
        }

        /// 
        /// Drilldown job handler that handles all drilldown jobs.
        /// 
        private void AutoDrillDownJobHandler(Object sender, DrilldownJobEventArgs e)
        {
            // Dispatches on the job function; functions other than Start, Finalize and
            // PrintJob_Finalize fall through the switch and do nothing.
            LlDrilldownJob function = e.Function;

            switch (function)
            {
                // The worker is built outside the lock. The lock covers only the increment and
                // registration, so each id is unique and is stored before Core gets it through
                // ReturnValue; with the counter at 4, the new job gets id 5.
                case LlDrilldownJob.Start:
                    {
                        // Create a drilldown worker.
                        var worker = new ListLabelDrilldownWorker(this, DrillDownJobFinished);
                        lock (drillDownWorker)
                        {
                            // Queue it.
                            ++jobId;
                            Logger.Info(LogCategory.Net, ">LlDrilldownJob.Start -> {0}", jobId);
                            drillDownWorker[jobId] = worker;
                            e.ReturnValue = jobId;
                        }

                        // Store the drilldown attributes.
                        worker.SetEventArgs(e);

                        // SetEventArgs has already given the worker the job attributes, so Print
                        // has them whether it runs on a new thread or inline.
                        if (!ForceSingleThread)
                        {
                            // Create the preview/export thread.
                            // STAThread
                            var thread = new Thread(new ThreadStart(worker.Print));
                            // The thread gets an STA apartment and the caller's current culture.
                            // The thread object is not kept or joined, so the handler returns
                            // while printing goes on.
                            thread.SetApartmentState(ApartmentState.STA);
                            thread.CurrentCulture = Thread.CurrentThread.CurrentCulture;
                            thread.Start();
                        }
                        else
                        {
                            // Inline, the event does not return until Print does.
                            worker.Print();
                        }

                        Logger.Info(LogCategory.Net, "<LlDrilldownJob.Start -> {0}", e.ReturnValue);
                        return;
                    }

                // JobId 0 is ignored here, as is an id no longer in the table, for example one
                // already removed through DrillDownJobFinished. A match is finalized and then
                // removed while the lock is held.
                case LlDrilldownJob.Finalize:
                    {
                        lock (drillDownWorker)
                        {
                            Logger.Info(LogCategory.Net, ">LlDrilldownJob.Finalize -> {0}", jobId);
                            ListLabelDrilldownWorker worker;
                            if (e.JobId != 0 && drillDownWorker.TryGetValue(e.JobId, out worker))
                            {
                                worker.FinalizePrinting();
                                drillDownWorker.Remove(e.JobId);
                            }
                        }

                        Logger.Info(LogCategory.Net, "<LlDrilldownJob.Finalize -> {0}", jobId);
                        return;
                    }

                // Only JobId 0 acts here; a nonzero id leaves every registered worker in place.
                case LlDrilldownJob.PrintJob_Finalize:
                    {
                        lock (drillDownWorker)
                        {
                            Logger.Info(LogCategory.Net, ">LlDrilldownJob.PrintJob_Finalize -> {0}", jobId);
                            if (e.JobId == 0)
                            {
                                // Finalizing and clearing both run under the lock, so another
                                // thread cannot register or remove a worker between the loop and
                                // Clear.
                                foreach (ListLabelDrilldownWorker w in drillDownWorker.Values)
                                    w.FinalizePrinting();

                                drillDownWorker.Clear();
                            }

                            Logger.Info(LogCategory.Net, "<LlDrilldownJob.PrintJob_Finalize -> {0}", jobId);
                        }
                        return;
                    }
            }
        }

        /// 
        /// Designer print job handler that handles all printjobs.
        /// 
        private void AutoDesignerPrintJobHandler(Object sender, DesignerPrintJobEventArgs e)
        {
            // Preview and export share one _worker and one _designerPrintJobThread field, so this
            // handler tracks at most one designer job at a time.
            switch (e.Function)
            {
                // Both start functions take the same path; the function only decides the thread
                // priority below.
                case LlDesignerPrintJob.StartPreview:
                case LlDesignerPrintJob.StartExport:
                    {
                        // Store the printjob attributes.
                        _worker.SetEventArgs(e);

                        // SetEventArgs runs before either branch, so the worker has the job data
                        // whether it prints on a new thread or inline.
                        if (!ForceSingleThread)
                        {
                            // Create the preview/export thread.
                            _designerPrintJobThread = new Thread(new ThreadStart(_worker.Print));
                            _designerPrintJobThread.SetApartmentState(ApartmentState.STA);
                            _designerPrintJobThread.CurrentCulture = Thread.CurrentThread.CurrentCulture;
                            // Preview threads run at BelowNormal priority, while export threads
                            // keep the default priority.
                            if (e.Function == LlDesignerPrintJob.StartPreview)
                                _designerPrintJobThread.Priority = ThreadPriority.BelowNormal;

                            _designerPrintJobThread.Start();
                            // Blocks this event until the worker reports that its thread has
                            // started; the handler returns only after that.
                            _worker.WaitForThreadStart();
                        }
                        else
                        {
                            // An inline print leaves _designerPrintJobThread as it was, so the
                            // abort, finalize and state cases below act only if a thread was
                            // started earlier.
                            _worker.Print();
                        }
                        return;
                    }

                // Abort reaches the worker only once a thread reference exists; with
                // ForceSingleThread and no earlier thread it does nothing.
                case LlDesignerPrintJob.AbortPreview:
                case LlDesignerPrintJob.AbortExport:
                    {
                        if (_designerPrintJobThread != null)
                            _worker.Abort();
                        break;
                    }

                case LlDesignerPrintJob.FinalizePreview:
                case LlDesignerPrintJob.FinalizeExport:
                    {
                        // Like abort, finalizing depends on a thread having been created, not on
                        // whether that thread is still running.
                        if (_designerPrintJobThread != null)
                            _worker.FinalizePrinting();
                        break;
                    }

                // The answer is 0 whenever the worker is exporting or no thread exists; otherwise
                // the worker's thread state is passed through. For example, an export on a live
                // thread gives 0 here but the thread state for GetExportJobState.
                case LlDesignerPrintJob.GetPreviewJobState:
                    {
                        // Can't call preview while exporting.
                        if (_worker.IsExporting)
                        {
                            e.ReturnValue = 0;
                        }
                        else
                        {
                            // Check the preview thread state if we have a preview printjob.
                            if (_designerPrintJobThread == null)
                            {
                                e.ReturnValue = 0;
                            }
                            else
                            {
                                e.ReturnValue = _worker.GetThreadState();
                            }
                        }

                        return;
                    }

                // Mirrors the preview query: 0 unless the worker is exporting and a thread exists,
                // so at most one of the two queries reports a live state.
                case LlDesignerPrintJob.GetExportJobState:
                    {
                        // Can't call export while previewing.
                        if (!_worker.IsExporting)
                        {
                            e.ReturnValue = 0;
                        }
                        else
                        {
                            // Check the export thread state if we have an export printjob.
                            if (_designerPrintJobThread == null)
                            {
                                e.ReturnValue = 0;
                            }
                            else
                            {
                                e.ReturnValue = _worker.GetThreadState();
                            }
                        }

                        return;
                    }
            }
        }
        #endregion


        #region Drilldown

        /// <summary>
        /// Unsubscribing first stops the handler from being attached twice when this runs again,
        /// and removing a handler that was never attached does nothing.
        /// </summary>
        void InitDrillDown()
        {
            Core.DrilldownJob -= AutoDrillDownJobHandler;

            // Add a drilldown event handler if the project has tables.
            IDataProvider dataProvider = GetDataProvider();
            // Without a provider or without tables, the handler stays detached, and the drilldown
            // option is left as it was rather than reset to 0.
            if (dataProvider != null && dataProvider.Tables.Count > 0)
            {
                Core.LlSetOption(LlOption.DrillDownParameter, 1);
                Core.DrilldownJob += AutoDrillDownJobHandler;
            }
        }

        /// <summary>
        /// Sets the report-parameter, expandable-region and interactive-sorting job options to 1.
        /// </summary>
        void InitReportParameterPrinting()
        {
            Core.LlSetOption(LlOption.ReportParameterJobParameter, 1);
            Core.LlSetOption(LlOption.ExpandableRegionsJobParameter, 1);
            Core.LlSetOption(LlOption.InteractiveSortingJobParameter, 1);

            // Create a drilldown event handler.
            Core.DrilldownJob -= AutoDrillDownJobHandler;
            // The handler is attached unconditionally, unlike InitDrillDown, which needs tables;
            // removing it first keeps a single subscription.
            Core.DrilldownJob += AutoDrillDownJobHandler;
        }
        #endregion
    }
}
