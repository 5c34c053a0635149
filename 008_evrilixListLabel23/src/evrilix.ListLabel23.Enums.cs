// Enums LlA... to LlN... that the ClientProfile file leaves out; written from their callers, values from LLConst where it defines them.
using System;

namespace evrilix.ListLabel23
{
	public enum LlAutoMasterMode { None = 0, AsFields = 1, AsVariables = 2 }

	public enum LlBoxType
	{
		None = -1, NormalMeter = 0, BridgeMeter = 1, Normalwait = 2, BridgeWait = 3, EmptyWait = 4, EmptyAbort = 5,
		Standard = 6, StandardAbort = 7, StandardNoTitle = 8, Marquee = 9
	}

	public enum LlButtonState { Default = 0, Enabled = 1, Disabled = 2, Invisible = 3 }

	[Flags]
	public enum LlDebug
	{
		Disabled = 0, Enabled = 1, Drawing = 2, NoCallbacks = 4, NoStorage = 8, NoWaitDialog = 16, NoSysInfo = 32,
		LogToFile = 64, PrinterInfo = 128
	}

	public enum LlDialog3DText { Texts_2D = 0, Texts_3D = 1 }
	public enum LlDialogBitmapButton { With_Bitmaps = 0, Without_Bitmaps = 8192 }
	public enum LlDialogFrame { Standard = 0 }
	public enum LlDialogMode { Standard = 0, Native2003 = 1, Office2003 = 2, Office2007 = 3 }

	public enum LlDictionaryType { Static = 0, Identifier = 1, Table = 2, Relation = 3, SortOrder = 4 }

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
		Pdf = 0, Html, Rtf, Bitmap, MetaFile, Tiff, MultiTiff, Jpeg, Png, Xls, Xlsx, Docx, Xps, Mhtml, Xhtml, Jqm, Xml, Text,
		TextLayout, Tty, Preview, Svg, SvgEmbeddedFonts, Pptx, RasterHiRes
	}

	public enum LlExpressionPart
	{
		Unknown = 0, Boolean, Number, Date, Text, Field, Function,
		UnaryOperatorSign, UnaryOperatorNegation,
		BinaryOperatorAdd, BinaryOperatorAddDateTime, BinaryOperatorSubtract, BinaryOperatorMultiply, BinaryOperatorDivide,
		BinaryOperatorModulo, BinaryOperatorAppend,
		RelationXor, RelationOr, RelationAnd, RelationEqual, RelationNotEqual, RelationLessThanOrEqual, RelationLessThan,
		RelationGreaterThanOrEqual, RelationGreaterThan
	}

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
		Barcode = 0x40000000
	}

	public enum LlItemPathReplaceFileType { Template = 1, Image = 2, Drilldown = 3, ReportSection_GTC = 4, ReportSection_TOC = 5, ReportSection_Index = 6 }

	public enum LlLanguage
	{
		Default = -1, German = 0, English = 1, Arabic = 2, Afrikaans = 3, Albanian = 4, Basque = 5, Bulgarian = 6, Byelorussian = 7,
		Catalan = 8, Chinese = 9, Croatian = 10, Czech = 11, Danish = 12, Dutch = 13, Estonian = 14, Faeroese = 15, Farsi = 16,
		Finnish = 17, French = 18, Greek = 19, Hebrew = 20, Hungarian = 21, Icelandic = 22, Indonesian = 23, Italian = 24,
		Japanese = 25, Korean = 26, Latvian = 27, Lithuanian = 28, Norwegian = 29, Polish = 30, Portuguese = 31, Romanian = 32,
		Russian = 33, Slovak = 34, Slovenian = 35, Serbian = 36, Spanish = 37, Swedish = 38, Thai = 39, Turkish = 40, Ukrainian = 41
	}

	[Flags]
	public enum LlNewExpressions { None = 0, Formula = 1 }
}
