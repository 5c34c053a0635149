/*
 * Converts export enums to and from plain strings. GetExportOptionString turns an LlExportOption
 * into a dotted option key such as "Export.Mail.SMTP.User". GetString turns an LlExportTarget into
 * a target code such as "PICTURE_PNG", and GetExtensionFromExportTarget gives a lowercase file
 * extension. GetTargetFromString parses a target code back into an LlExportTarget. The three
 * enum-to-string methods are switch expressions with no shared state that return string.Empty for
 * unlisted values, while the parser throws instead. The tables are not exact inverses, so a target
 * sent through GetString and back can return as a different member.
 */
namespace evrilix.ListLabel23;

public static class ExportEnumHelper
{
    /// <summary>
    /// Maps each option to its key string verbatim, mixed casing included, such as
    /// "Picture.JpegEncoding" next to "Picture.JPEGQuality", or
    /// "XLS.IgnoreLinewrapForDataOnlyExport"; a new entry must copy the exact spelling wanted. Keys
    /// are segments joined by dots. For example, ExportMailPop3ServerPort becomes
    /// "Export.Mail.POP3.ServerPort", and VerbosityLLXObjectHtmlObject becomes
    /// "Verbosity.LLXObject.HTMLObj", whose last segment is not spelled like the enum name. The
    /// method is internal, so only code in this assembly reaches it.
    /// </summary>
    internal static string GetExportOptionString(LlExportOption exportOption)
    {
        // An option value with no arm here, such as an integer cast to the enum that matches no
        // listed member, falls to the discard arm and yields string.Empty rather than an
        // exception. An empty result is therefore the only sign that an option is unmapped.
        return exportOption switch
        {
            LlExportOption.ExportFile => "Export.File",
            LlExportOption.ExportPath => "Export.Path",
            LlExportOption.ExportAllInOneFile => "Export.AllInOneFile",
            LlExportOption.ExportTarget => "Export.Target",
            LlExportOption.ExportQuiet => "Export.Quiet",
            LlExportOption.ExportShowResult => "Export.ShowResult",
            LlExportOption.ExportShowResultAvailable => "Export.ShowResultAvailable",
            LlExportOption.ExportSendAsMail => "Export.SendAsMail",
            LlExportOption.ExportSendAsMailAvailable => "Export.SendAsMailAvailable",
            LlExportOption.ExportMailBody => "Export.Mail.Body",
            LlExportOption.ExportMailSecureConnection => "Export.Mail.SecureConnection",
            LlExportOption.ExportMailAttachmentList => "Export.Mail.AttachmentList",
            LlExportOption.ExportMailSmtpServerTimeOut => "Export.Mail.SMTP.ServerTimeOut",
            LlExportOption.ExportMailSmtpServerAddress => "Export.Mail.SMTP.ServerAddress",
            LlExportOption.ExportMailSmtpServerPort => "Export.Mail.SMTP.ServerPort",
            LlExportOption.ExportMailSmtpUser => "Export.Mail.SMTP.User",
            LlExportOption.ExportMailSmtpPassword => "Export.Mail.SMTP.Password",
            LlExportOption.ExportMailSmtpProxyType => "Export.Mail.SMTP.ProxyType",
            LlExportOption.ExportMailSmtpProxyAddress => "Export.Mail.SMTP.ProxyAddress",
            LlExportOption.ExportMailSmtpProxyPort => "Export.Mail.SMTP.ProxyPort",
            LlExportOption.ExportMailSmtpProxyUser => "Export.Mail.SMTP.ProxyUser",
            LlExportOption.ExportMailSmtpProxyPassword => "Export.Mail.SMTP.ProxyPassword",
            LlExportOption.ExportMailSmtpSenderAddress => "Export.Mail.SMTP.SenderAddress",
            LlExportOption.ExportMailSmtpSenderName => "Export.Mail.SMTP.SenderName",
            LlExportOption.ExportMailSmtpReplyTo => "Export.Mail.SMTP.ReplyTo",
            LlExportOption.ExportMailSmtpFrom => "Export.Mail.SMTP.From",
            LlExportOption.ExportMailSmtpPopBeforeSmtp => "Export.Mail.SMTP.POPBeforeSMTP",
            LlExportOption.ExportMailSmtpServerUser => "Export.Mail.SMTP.ServerUser",
            LlExportOption.ExportMailSmtpServerPassword => "Export.Mail.SMTP.ServerPassword",
            LlExportOption.ExportMailTo => "Export.Mail.To",
            LlExportOption.ExportMailCc => "Export.Mail.CC",
            LlExportOption.ExportMailBcc => "Export.Mail.BCC",
            LlExportOption.ExportMailProvider => "Export.Mail.Provider",
            LlExportOption.ExportMailSubject => "Export.Mail.Subject",
            LlExportOption.ExportMailShowDialog => "Export.Mail.ShowDialog",
            LlExportOption.ExportMailSendResultAs => "Export.Mail.SendResultAs",
            LlExportOption.ExportSaveAsZip => "Export.SaveAsZIP",
            LlExportOption.ExportSaveAsZipAvailable => "Export.SaveAsZIPAvailable",
            LlExportOption.ExportZipFile => "Export.ZIPFile",
            LlExportOption.ExportZipPath => "Export.ZIPPath",
            LlExportOption.ExportOnlyTableData => "Export.OnlyTableData",
            LlExportOption.ExportSignResult => "Export.SignResult",
            LlExportOption.ExportSignResultAvailable => "Export.SignResultAvailable",
            LlExportOption.ExportSignatureProvider => "Export.SignatureProvider",
            LlExportOption.ExportSignatureProviderOption => "Export.SignatureProvider.Option",
            LlExportOption.ExportSignatureFormat => "Export.SignatureFormat",
            LlExportOption.PictureJpegEncoding => "Picture.JpegEncoding",
            LlExportOption.PictureFormat => "Picture.Format",
            LlExportOption.PictureJpegQuality => "Picture.JPEGQuality",
            LlExportOption.PictureBitsPerPixel => "Picture.BitsPerPixel",
            LlExportOption.UsePosFrame => "UsePosFrame",
            LlExportOption.VerbosityRectangle => "Verbosity.Rectangle",
            LlExportOption.VerbosityBarcode => "Verbosity.Barcode",
            LlExportOption.VerbosityDrawing => "Verbosity.Drawing",
            LlExportOption.VerbosityEllipse => "Verbosity.Ellipse",
            LlExportOption.VerbosityLine => "Verbosity.Line",
            LlExportOption.VerbosityText => "Verbosity.Text",
            LlExportOption.VerbosityTextFrames => "Verbosity.Text.Frames",
            LlExportOption.VerbosityRtf => "Verbosity.RTF",
            LlExportOption.VerbosityRtfFrames => "Verbosity.RTF.Frames",
            LlExportOption.VerbosityTable => "Verbosity.Table",
            LlExportOption.VerbosityTableCell => "Verbosity.Table.Cell",
            LlExportOption.VerbosityTableFrames => "Verbosity.Table.Frames",
            LlExportOption.VerbosityLLXObject => "Verbosity.LLXObject",
            LlExportOption.VerbosityLLXObjectHtmlObject => "Verbosity.LLXObject.HTMLObj",
            LlExportOption.HtmlTitle => "HTML.Title",
            LlExportOption.HtmlFormHeader => "HTML.FormHeader",
            LlExportOption.HtmlFormFooter => "HTML.FormFooter",
            LlExportOption.LayouterPercentaged => "Layouter.Percentaged",
            LlExportOption.LayouterFixedPageHeight => "Layouter.FixedPageHeight",
            LlExportOption.PdfTitle => "PDF.Title",
            LlExportOption.PdfSubject => "PDF.Subject",
            LlExportOption.PdfKeywords => "PDF.Keywords",
            LlExportOption.PdfAuthor => "PDF.Author",
            LlExportOption.PdfEncryptionEncryptFile => "PDF.Encryption.EncryptFile",
            LlExportOption.PdfEncryptionEnablePrinting => "PDF.Encryption.EnablePrinting",
            LlExportOption.PdfEncryptionEnableChanging => "PDF.Encryption.EnableChanging",
            LlExportOption.PdfEncryptionEnableCopying => "PDF.Encryption.EnableCopying",
            LlExportOption.PdfEncryptionLevel => "PDF.Encryption.Level",
            LlExportOption.PdfOwnerPassword => "PDF.OwnerPassword",
            LlExportOption.PdfUserPassword => "PDF.UserPassword",
            LlExportOption.PdfFontMode => "PDF.FontMode",
            LlExportOption.PdfExcludedFonts => "PDF.ExcludedFonts",
            LlExportOption.PdfCompressStreamMethod => "PDF.CompressStreamMethod",
            LlExportOption.PdfPdfAMode => "PDF.PDFAMode",
            LlExportOption.PdfDontStackWorldModifications => "PDF.DontStackWorldModifications",
            LlExportOption.PdfFileAttachments => "PDF.FileAttachments",
            LlExportOption.Resolution => "Resolution",
            LlExportOption.TxtFrameChar => "TXT.FrameChar",
            LlExportOption.TxtSeparatorChar => "TXT.SeparatorChar",
            LlExportOption.TxtIgnoreGroupLines => "TXT.IgnoreGroupLines",
            LlExportOption.TxtIgnoreHeaderFooterLines => "TXT.IgnoreHeaderFooterLines",
            LlExportOption.TxtCharset => "TXT.Charset",
            LlExportOption.TtyEmulation => "TTY.Emulation",
            LlExportOption.TtyDestination => "TTY.Destination",
            LlExportOption.TtyDefaultFilename => "TTY.DefaultFilename",
            LlExportOption.TtyAdvanceAfterPrint => "TTY.AdvanceAfterPrint",
            LlExportOption.TiffCompressionType => "TIFF.CompressionType",
            LlExportOption.TiffCompressionQuality => "TIFF.CompressionQuality",
            LlExportOption.XlsFontScalingPercentage => "XLS.FontScalingPercentage",
            LlExportOption.XlsPrintingZoom => "XLS.PrintingZoom",
            LlExportOption.XlsIgnoreGroupLines => "XLS.IgnoreGroupLines",
            LlExportOption.XlsIgnoreHeaderFooterLines => "XLS.IgnoreHeaderFooterLines",
            LlExportOption.XlsIgnoreLineWrapForDataOnlyExport => "XLS.IgnoreLinewrapForDataOnlyExport",
            LlExportOption.XlsConvertNumeric => "XLS.ConvertNumeric",
            LlExportOption.XlsAllPagesOneSheet => "XLS.AllPagesOneSheet",
            LlExportOption.XlsWorksheetName => "XLS.WorksheetName",
            LlExportOption.XlsAutoFit => "XLS.AutoFit",
            LlExportOption.XmlTitle => "XML.Title",
            LlExportOption.XhtmlUseAdvancedCss => "XHTML.UseAdvancedCSS",
            LlExportOption.XhtmlToolbarType => "XHTML.ToolbarType",
            LlExportOption.XhtmlTitle => "XHTML.Title",
            LlExportOption.XhtmlUseSeparateCss => "XHTML.UseSeparateCSS",
            LlExportOption.JqmTitle => "JQM.Title",
            LlExportOption.JqmCDN => "JQM.CDN",
            LlExportOption.JqmListDataFilter => "JQM.ListDataFilter",
            LlExportOption.JqmUseDividerLines => "JQM.UseDividerLines",
            LlExportOption.JqmBaseTheme => "JQM.BaseTheme",
            LlExportOption.JqmHeaderTheme => "JQM.HeaderTheme",
            LlExportOption.JqmDividerTheme => "JQM.DividerTheme",
            LlExportOption.JqmColumnMode => "JQM.ColumnMode",
            LlExportOption.DocxFontScalingPercentage => "DOCX.FontScalingPercentage",
            LlExportOption.DocxAllPagesOneFile => "DOCX.AllPagesOneFile",
            LlExportOption.DocxCellScalingPercentageWidth => "DOCX.CellScalingPercentageWidth",
            LlExportOption.DocxCellScalingPercentageHeight => "DOCX.CellScalingPercentageHeight",
            LlExportOption.DocxFloatingTableMode => "DOCX.FloatingTableMode",
            LlExportOption.SvgTitle => "SVG.Title",
            LlExportOption.XlsFileFormat => "XLS.FileFormat",
            LlExportOption.PdfZUGFeRDXmlPath => "PDF.ZUGFeRDXmlPath",
            LlExportOption.PdfZUGFeRDConformanceLevel => "PDF.ZUGFeRDConformanceLevel",
            LlExportOption.PdfZUGFeRDModulePath => "PDF.ZUGFeRDModulePath",
            LlExportOption.PptxFontScalingPercentage => "PPTX.FontScalingPercentage",
            LlExportOption.PptxAnimation => "PPTX.Animation",
            LlExportOption.ExportMailPop3SocketTimeout => "Export.Mail.POP3.SocketTimeout",
            LlExportOption.ExportMailPop3SenderDomain => "Export.Mail.POP3.SenderDomain",
            LlExportOption.ExportMailPop3ServerPort => "Export.Mail.POP3.ServerPort",
            LlExportOption.ExportMailPop3ServerAddress => "Export.Mail.POP3.ServerAddress",
            LlExportOption.ExportMailPop3ServerUser => "Export.Mail.POP3.ServerUser",
            LlExportOption.ExportMailPop3ServerPassword => "Export.Mail.POP3.ServerPassword",
            LlExportOption.ExportMailPop3ProxyAddress => "Export.Mail.POP3.ProxyAddress",
            LlExportOption.ExportMailPop3ProxyPort => "Export.Mail.POP3.ProxyPort",
            LlExportOption.ExportMailPop3ProxyUser => "Export.Mail.POP3.ProxyUser",
            LlExportOption.ExportMailPop3ProxyPassword => "Export.Mail.POP3.ProxyPassword",
            LlExportOption.ExportMailXmapiServerUser => "Export.Mail.XMAPI.ServerUser",
            LlExportOption.ExportMailXmapiServerPassword => "Export.Mail.XMAPI.ServerPassword",
            LlExportOption.ExportMailXmapiSuppressLogonFailure => "Export.Mail.XMAPI.SuppressLogonFailure",
            LlExportOption.ExportMailXmapiDeleteAfterSend => "Export.Mail.XMAPI.DeleteAfterSend",
            _ => string.Empty,
        };
    }

    /// <summary>
    /// Returns the target code for an export target. Several targets share one code: Png and
    /// RasterHiRes both give "PICTURE_PNG", Xls and Xlsx both give "XLS", and Svg and
    /// SvgEmbeddedFonts both give "SVG". The code alone therefore cannot tell these pairs apart.
    /// Image formats carry a "PICTURE_" prefix; for example, Tiff gives "PICTURE_TIFF" and
    /// MultiTiff gives "PICTURE_MULTITIFF".
    /// </summary>
    public static string GetString(LlExportTarget exportTarget)
    {
        // Any target not listed falls to the discard arm and gives string.Empty. Tracing a round
        // trip: GetString(Xlsx) is "XLS", and GetTargetFromString("XLS") returns Xls, not Xlsx.
        // Likewise, RasterHiRes comes back as Png and SvgEmbeddedFonts as Svg.
        return exportTarget switch
        {
            LlExportTarget.Pdf => "PDF",
            LlExportTarget.Html => "HTML",
            LlExportTarget.Rtf => "RTF",
            LlExportTarget.Bitmap => "PICTURE_BMP",
            LlExportTarget.MetaFile => "PICTURE_EMF",
            LlExportTarget.Tiff => "PICTURE_TIFF",
            LlExportTarget.MultiTiff => "PICTURE_MULTITIFF",
            LlExportTarget.Jpeg => "PICTURE_JPEG",
            LlExportTarget.Png or LlExportTarget.RasterHiRes => "PICTURE_PNG",
            LlExportTarget.Xls or LlExportTarget.Xlsx => "XLS",
            LlExportTarget.Docx => "DOCX",
            LlExportTarget.Xps => "XPS",
            LlExportTarget.Mhtml => "MHTML",
            LlExportTarget.Xhtml => "XHTML",
            LlExportTarget.Jqm => "JQM",
            LlExportTarget.Xml => "XML",
            LlExportTarget.Text => "TXT",
            LlExportTarget.TextLayout => "TXT_LAYOUT",
            LlExportTarget.Tty => "TTY",
            LlExportTarget.Preview => "PRV",
            LlExportTarget.Svg or LlExportTarget.SvgEmbeddedFonts => "SVG",
            LlExportTarget.Pptx => "PPTX",
            _ => string.Empty,
        };
    }

    /// <summary>
    /// Returns a lowercase extension with no leading dot, so a caller building a file name adds the
    /// dot itself. For example, Pdf gives "pdf", and "report" + "." + that gives "report.pdf".
    /// Html, Xhtml and Jqm all give "htm", Tiff and MultiTiff give "tif", Text and TextLayout give
    /// "txt", and Preview gives "ll". Unlike GetString, this method tells Xls and Xlsx apart ("xls"
    /// versus "xlsx").
    /// </summary>
    public static string GetExtensionFromExportTarget(LlExportTarget exportTarget)
    {
        // RasterHiRes and SvgEmbeddedFonts have no arm in this switch, so they fall to the discard
        // arm and get string.Empty, as does any other unlisted value.
        return exportTarget switch
        {
            LlExportTarget.Pdf => "pdf",
            LlExportTarget.Html or LlExportTarget.Xhtml or LlExportTarget.Jqm => "htm",
            LlExportTarget.Rtf => "rtf",
            LlExportTarget.Bitmap => "bmp",
            LlExportTarget.MetaFile => "emf",
            LlExportTarget.Tiff or LlExportTarget.MultiTiff => "tif",
            LlExportTarget.Jpeg => "jpg",
            LlExportTarget.Png => "png",
            LlExportTarget.Xls => "xls",
            LlExportTarget.Xlsx => "xlsx",
            LlExportTarget.Docx => "docx",
            LlExportTarget.Xps => "xps",
            LlExportTarget.Mhtml => "mhtml",
            LlExportTarget.Xml => "xml",
            LlExportTarget.Text or LlExportTarget.TextLayout => "txt",
            LlExportTarget.Tty => "tty",
            LlExportTarget.Preview => "ll",
            LlExportTarget.Svg => "svg",
            LlExportTarget.Pptx => "pptx",
            _ => string.Empty,
        };
    }

    /// <summary>
    /// Parses a target code case-insensitively by upper-casing it with the invariant culture first,
    /// so "pdf", "Pdf" and "PDF" all return Pdf whatever the current culture is. The input is
    /// compared whole and surrounding spaces are not trimmed, so " PDF" matches no case and throws.
    /// A null target throws NullReferenceException at the ToUpperInvariant call, before any case is
    /// tried.
    /// </summary>
    public static LlExportTarget GetTargetFromString(string target)
    {
        // Besides the codes GetString produces, this switch also accepts "XLSX", which GetString
        // never returns. It has no case for SvgEmbeddedFonts or RasterHiRes, so those two targets
        // cannot be produced from a string.
        switch (target.ToUpperInvariant())
        {
            case "HTML5":
            case "PDF":
                return LlExportTarget.Pdf;
            case "HTML":
                return LlExportTarget.Html;
            case "RTF":
                return LlExportTarget.Rtf;
            case "PICTURE_BMP":
                return LlExportTarget.Bitmap;
            case "PICTURE_EMF":
                return LlExportTarget.MetaFile;
            case "PICTURE_TIFF":
                return LlExportTarget.Tiff;
            case "PICTURE_MULTITIFF":
                return LlExportTarget.MultiTiff;
            case "PICTURE_JPEG":
                return LlExportTarget.Jpeg;
            case "PICTURE_PNG":
                return LlExportTarget.Png;
            case "XLS":
                return LlExportTarget.Xls;
            case "XLSX":
                return LlExportTarget.Xlsx;
            case "DOCX":
                return LlExportTarget.Docx;
            case "XPS":
                return LlExportTarget.Xps;
            case "MHTML":
                return LlExportTarget.Mhtml;
            case "XHTML":
                return LlExportTarget.Xhtml;
            case "SVG":
                return LlExportTarget.Svg;
            case "JQM":
                return LlExportTarget.Jqm;
            case "XML":
                return LlExportTarget.Xml;
            case "TXT":
                return LlExportTarget.Text;
            case "TXT_LAYOUT":
                return LlExportTarget.TextLayout;
            case "TTY":
                return LlExportTarget.Tty;
            case "PRV":
                return LlExportTarget.Preview;
            case "PPTX":
                return LlExportTarget.Pptx;
            // Any other string raises ListLabelException, including the empty string that
            // GetString returns for unlisted targets. The message uses the original, not
            // upper-cased, input, e.g. "foo is an unknown export target".
            default:
                throw new ListLabelException(target + " is an unknown export target");
        }
    }
}
