// Enums LlA... to LlN... of the wrapper; where LLConst defines a value, the enum has the same.
using System;

namespace evrilix.ListLabel23
{
	public enum LlAutoMasterMode { None = 0, AsFields = 1, AsVariables = 2 }

	/// <summary>
	/// None is -1, below the count that starts at 0, so a zero-valued LlBoxType is NormalMeter, not
	/// None.
	/// </summary>
	public enum LlBoxType
	{
		None = -1, NormalMeter = 0, BridgeMeter = 1, Normalwait = 2, BridgeWait = 3, EmptyWait = 4, EmptyAbort = 5,
		Standard = 6, StandardAbort = 7, StandardNoTitle = 8, Marquee = 9
	}

	public enum LlButtonState { Default = 0, Enabled = 1, Disabled = 2, Invisible = 3 }

	/// <summary>
	/// Values combine bitwise, so Enabled | LogToFile is 65. Disabled is 0, the empty set:
	/// HasFlag(Disabled) is true for any value, so test it with == and test the other bits with a
	/// mask or HasFlag.
	/// </summary>
	[Flags]
	public enum LlDebug
	{
		Disabled = 0, Enabled = 1, Drawing = 2, NoCallbacks = 4, NoStorage = 8, NoWaitDialog = 16, NoSysInfo = 32,
		LogToFile = 64, PrinterInfo = 128
	}

	public enum LlDialog3DText { Texts_2D = 0, Texts_3D = 1 }
	/// <summary>
	/// Without_Bitmaps is 8192, the single bit 0x2000; With_Bitmaps is that bit's absence.
	/// </summary>
	public enum LlDialogBitmapButton { With_Bitmaps = 0, Without_Bitmaps = 8192 }
	public enum LlDialogFrame { Standard = 0 }
	public enum LlDialogMode { Standard = 0, Native2003 = 1, Office2003 = 2, Office2007 = 3 }

	public enum LlDictionaryType { Static = 0, Identifier = 1, Table = 2, Relation = 3, SortOrder = 4 }

	/// <summary>
	/// Members take implicit values from 0 in declaration order (ExportFile 0, ExportPath 1, and so
	/// on). Inserting or reordering a name shifts every later value and changes what stored or
	/// exchanged numbers mean.
	/// </summary>
	public enum LlExportOption
	{
		ExportFile, ExportPath, ExportAllInOneFile, ExportTarget, ExportQuiet, ExportShowResult, ExportShowResultAvailable,
		ExportSendAsMail, ExportSendAsMailAvailable, ExportMailBody, ExportMailSecureConnection, ExportMailAttachmentList,
		ExportMailSmtpServerTimeOut, ExportMailSmtpServerAddress, ExportMailSmtpServerPort, ExportMailSmtpUser, ExportMailSmtpPassword,
		ExportMailSmtpProxyType, ExportMailSmtpProxyAddress, ExportMailSmtpProxyPort, ExportMailSmtpProxyUser, ExportMailSmtpProxyPassword,
		ExportMailSmtpSenderAddress, ExportMailSmtpSenderName, ExportMailSmtpReplyTo, ExportMailSmtpFrom, ExportMailSmtpPopBeforeSmtp,
		ExportMailSmtpServerUser, ExportMailSmtpServerPassword, ExportMailTo, ExportMailCc, ExportMailBcc, ExportMailProvider,
		ExportMailSubject, ExportMailShowDialog, ExportMailSendResultAs, ExportMailPop3ProxyAddress, ExportMailPop3ProxyPassword,
		ExportMailPop3ProxyPort, ExportMailPop3ProxyUser, ExportMailPop3SenderDomain, ExportMailPop3ServerAddress,
		ExportMailPop3ServerPassword, ExportMailPop3ServerPort, ExportMailPop3ServerUser, ExportMailPop3SocketTimeout,
		ExportMailXmapiDeleteAfterSend, ExportMailXmapiServerPassword, ExportMailXmapiServerUser, ExportMailXmapiSuppressLogonFailure,
		ExportSaveAsZip, ExportSaveAsZipAvailable, ExportZipFile, ExportZipPath, ExportOnlyTableData, ExportSignResult,
		ExportSignResultAvailable, ExportSignatureProvider, ExportSignatureProviderOption, ExportSignatureFormat, ExportOptionForcedDpi,
		PictureJpegEncoding, PictureFormat, PictureJpegQuality, PictureBitsPerPixel, UsePosFrame, Resolution,
		VerbosityRectangle, VerbosityBarcode, VerbosityDrawing, VerbosityEllipse, VerbosityLine, VerbosityText, VerbosityTextFrames,
		VerbosityRtf, VerbosityRtfFrames, VerbosityTable, VerbosityTableCell, VerbosityTableFrames, VerbosityLLXObject,
		VerbosityLLXObjectHtmlObject, DocxAllPagesOneFile, DocxCellScalingPercentageHeight, DocxCellScalingPercentageWidth,
		DocxFloatingTableMode, DocxFontScalingPercentage, HtmlFormFooter, HtmlFormHeader, HtmlTitle, JqmBaseTheme, JqmCDN,
		JqmColumnMode, JqmDividerTheme, JqmHeaderTheme, JqmListDataFilter, JqmTitle, JqmUseDividerLines, LayouterFixedPageHeight,
		LayouterPercentaged, PdfAuthor, PdfCompressStreamMethod, PdfDontStackWorldModifications, PdfEncryptionEnableChanging,
		PdfEncryptionEnableCopying, PdfEncryptionEnablePrinting, PdfEncryptionEncryptFile, PdfEncryptionLevel, PdfExcludedFonts,
		PdfFileAttachments, PdfFontMode, PdfKeywords, PdfOwnerPassword, PdfPdfAMode, PdfSubject, PdfTitle, PdfUserPassword,
		PdfZUGFeRDConformanceLevel, PdfZUGFeRDModulePath, PdfZUGFeRDXmlPath, PptxAnimation, PptxFontScalingPercentage, SvgTitle,
		TiffCompressionQuality, TiffCompressionType, TtyAdvanceAfterPrint, TtyDefaultFilename, TtyDestination, TtyEmulation,
		TxtCharset, TxtFrameChar, TxtIgnoreGroupLines, TxtIgnoreHeaderFooterLines, TxtSeparatorChar, XhtmlTitle, XhtmlToolbarType,
		XhtmlUseAdvancedCss, XhtmlUseSeparateCss, XlsAllPagesOneSheet, XlsAutoFit, XlsConvertNumeric, XlsFileFormat,
		XlsFontScalingPercentage, XlsIgnoreGroupLines, XlsIgnoreHeaderFooterLines, XlsIgnoreLineWrapForDataOnlyExport,
		XlsPrintingZoom, XlsWorksheetName, XmlTitle
	}

	/// <summary>0 (the default of a fresh variable) is the PDF target.</summary>
	public enum LlExportTarget
	{
		/// <summary>
		/// Only Pdf is explicit. The rest count on from it, Html 1 up to RasterHiRes 24, so the
		/// order here fixes the values.
		/// </summary>
		Pdf = 0, Html, Rtf, Bitmap, MetaFile, Tiff, MultiTiff, Jpeg, Png, Xls, Xlsx, Docx, Xps, Mhtml, Xhtml, Jqm, Xml, Text,
		TextLayout, Tty, Preview, Svg, SvgEmbeddedFonts, Pptx, RasterHiRes
	}

	public enum LlExpressionPart
	{
		/// <summary>
		/// Values run on from Unknown = 0: Boolean to Text are 1 to 4, Field 5, Function 6, the
		/// unary operators 7 and 8, the binary operators 9 to 15 and the relations 16 to 24.
		/// </summary>
		Unknown = 0, Boolean, Number, Date, Text, Field, Function,
		UnaryOperatorSign, UnaryOperatorNegation,
		BinaryOperatorAdd, BinaryOperatorAddDateTime, BinaryOperatorSubtract, BinaryOperatorMultiply, BinaryOperatorDivide,
		BinaryOperatorModulo, BinaryOperatorAppend,
		RelationXor, RelationOr, RelationAnd, RelationEqual, RelationNotEqual, RelationLessThanOrEqual, RelationLessThan,
		RelationGreaterThanOrEqual, RelationGreaterThan
	}

	/// <summary>
	/// Each base type is one high bit (Text 0x10000000, Numeric 0x08000000, Date 0x04000000 and so
	/// on), and variants add low bits to it. NumericText is Numeric plus 1 and Date_Localized is
	/// Date plus 8, so a mask such as (value &amp; 0x04000000) != 0 matches Date, DateTime and
	/// Date_Localized alike.
	/// </summary>
	public enum LlFieldType
	{
		Unknown = 0,
		Text = 0x10000000,
		Numeric = 0x08000000,
		NumericText = 0x08000001,
		Date = 0x04000000,
		DateTime = 0x04000001,
		Date_Localized = 0x04000008,
		Boolean = 0x02000000,
		Rtf = 0x01000000,
		Html = 0x00800000,
		Drawing = 0x20000000,
		/// <summary>
		/// This is the same number, 0x40000000, as LlBarcodeType.EAN13.
		/// </summary>
		Barcode = 0x40000000
	}

	/// <summary>
	/// Numbering starts at 1, so default(LlItemPathReplaceFileType), which is 0, names no member.
	/// </summary>
	public enum LlItemPathReplaceFileType { Template = 1, Image = 2, Drilldown = 3, ReportSection_GTC = 4, ReportSection_TOC = 5, ReportSection_Index = 6 }

	public enum LlLanguage
	{
		/// <summary>
		/// Default is -1 and the languages are numbered from 0, so a zero-valued LlLanguage is
		/// German, not Default.
		/// </summary>
		Default = -1, German = 0, English = 1, Arabic = 2, Afrikaans = 3, Albanian = 4, Basque = 5, Bulgarian = 6, Byelorussian = 7,
		Catalan = 8, Chinese = 9, Croatian = 10, Czech = 11, Danish = 12, Dutch = 13, Estonian = 14, Faeroese = 15, Farsi = 16,
		Finnish = 17, French = 18, Greek = 19, Hebrew = 20, Hungarian = 21, Icelandic = 22, Indonesian = 23, Italian = 24,
		Japanese = 25, Korean = 26, Latvian = 27, Lithuanian = 28, Norwegian = 29, Polish = 30, Portuguese = 31, Romanian = 32,
		Russian = 33, Slovak = 34, Slovenian = 35, Serbian = 36, Spanish = 37, Swedish = 38, Thai = 39, Turkish = 40, Ukrainian = 41
	}

	[Flags]
	public enum LlNewExpressions { None = 0, Formula = 1 }

	/// <summary>Chart types of the DOM's chart object; the Engine_ and LL_CHARTTYPE_ names callers use are aliases of the chart they make.</summary>
	public enum LlChartType
	{
		/// <summary>
		/// The chart kinds are numbered 0 to 30 in this order (Bar2D 0, Pie2D 9, Donut2D 22,
		/// TreeMapClustered 30); every later name reuses one of these values.
		/// </summary>
		Bar2D, Bar2DClustered, Bar2DStacked, Bar2DStackedRelative, Bar3D, Bar3DClustered, Bar3DMultiRow, Bar3DStacked, Bar3DStackedRelative,
		Pie2D, Pie3D, LineSimple, LineMultiRow, LineStacked, LineStackedRelative, AreaSimple, AreaStacked, AreaStackedRelative,
		BubbleSorted, BubbleScattered, FunnelHorizontal, FunnelVertical, Donut2D, Donut3D,
		RadarSimple, RadarClustered, RadarStacked, RadarStackedRelative, ShapeFile, TreeMapSimple, TreeMapClustered,
		/// <summary>
		/// Because aliases share values, ToString and Enum.GetName may return either the kind's own
		/// name or an alias for the same value, so compare values, not names. LL_CHARTTYPE_PIE and
		/// LL_CHARTTYPE_PIE_ROUND both give Pie2D.
		/// </summary>
		Engine_Bar2D = Bar2D, Engine_Bar3D = Bar3D, Engine_Pie2D = Pie2D, Engine_Pie3D = Pie3D, Engine_Donut2D = Donut2D, Engine_Donut3D = Donut3D,
		LL_CHARTTYPE_BAR_SIMPLE = Bar2D, LL_CHARTTYPE_BAR_CLUSTERED = Bar2DClustered, LL_CHARTTYPE_BAR_STACKED = Bar2DStacked,
		LL_CHARTTYPE_BAR_RELATIVE = Bar2DStackedRelative, LL_CHARTTYPE_BAR_SIMPLE3D = Bar3D, LL_CHARTTYPE_BAR_CLUSTERED3D = Bar3DClustered,
		LL_CHARTTYPE_BAR_MULTIROW3D = Bar3DMultiRow, LL_CHARTTYPE_BAR_STACKED3D = Bar3DStacked, LL_CHARTTYPE_BAR_RELATIVE3D = Bar3DStackedRelative,
		LL_CHARTTYPE_PIE = Pie2D, LL_CHARTTYPE_PIE_ROUND = Pie2D, LL_CHARTTYPE_PIE_ROUND3D = Pie3D, LL_CHARTTYPE_RING_ROUND = Donut2D,
		LL_CHARTTYPE_LINE = LineSimple, LL_CHARTTYPE_LINE_MULTIROW = LineMultiRow, LL_CHARTTYPE_LINE_STACKED = LineStacked,
		LL_CHARTTYPE_LINE_RELATIVE = LineStackedRelative, LL_CHARTTYPE_AREA_SIMPLE = AreaSimple, LL_CHARTTYPE_AREA_STACKED = AreaStacked,
		LL_CHARTTYPE_AREA_RELATIVE = AreaStackedRelative, LL_CHARTTYPE_FUNNEL_HORIZONTAL = FunnelHorizontal, LL_CHARTTYPE_FUNNEL_VERTICAL = FunnelVertical,
		LL_CHARTTYPE_RADAR_SIMPLE = RadarSimple, LL_CHARTTYPE_RADAR_CLUSTERED = RadarClustered, LL_CHARTTYPE_RADAR_STACKED = RadarStacked,
		LL_CHARTTYPE_RADAR_RELATIVE = RadarStackedRelative, LL_CHARTTYPE_TREEMAP_SIMPLE = TreeMapSimple, LL_CHARTTYPE_TREEMAP_MULTIROW = TreeMapClustered
	}

	/// <summary>Barcode types as LLConst's LL_BARCODE_ values (the DOM stores them less 0x40000000).</summary>
	public enum LlBarcodeType
	{
		/// <summary>
		/// Values count on from EAN13 = 0x40000000: EAN8 is 0x40000001 and ISBN is 0x40000022.
		/// Subtracting 0x40000000 gives the DOM's number, so Code128 becomes 13.
		/// </summary>
		EAN13 = 1073741824, EAN8, UPCA, UPCE, Code3of9, Code25Industrial, Code25Interleaved, Code25Datalogic, Code25Matrix, Postnet, FIM,
		Codabar, EAN128, Code128, DP_Leitcode, DP_Identcode, German_Parcel, Code93, MSI, Code11, MSI_10_CD, MSI_10_10, MSI_11_10, MSI_Plain,
		EAN14, UCC14, Code39, Code39_CRC43, PZN, Code39_Ext, Japanese_Postal, RM4SCC, RM4SCC_CRC, SSCC, ISBN,
		/// <summary>
		/// PDF417 restarts at 0x40000040, leaving 0x40000023 to 0x4000003F unnamed. The members
		/// after it run up to QRCode at 0x40000046, which the DOM holds as 70.
		/// </summary>
		PDF417 = 1073741888, Maxicode, Maxicode_UPS, Japan_Postal, Datamatrix, Aztec, QRCode
	}


	/// <summary>Parts of a job's state that LlJobStateSave/LlJobStateRestore keep.</summary>
	[Flags]
	public enum JobStateFlags { None = 0, Datasource = 1, Structure = 2, FontCollection = 4, ProjectSetup = 8 }

	/// <summary>Handles of the engine that LlGetOption(LlConfigurationOption) returns.</summary>
	public enum LlConfigurationOption { ListLabelResourcesDLL = 1 }
}
