/*
 * Defines, in one internal struct, named numbers for languages, callback commands and
 * notifications, option ids, object and field types, print modes and flags, storage options, error
 * and warning codes, and the window messages and menu ids of a preview viewer control, plus two
 * strings. No member runs code: every member is a compile-time const, read as LlConst.NAME and
 * copied into whatever code in the assembly reads it. Some groups are plain ordinals. Others are
 * single-bit flags that combine with OR and are split apart again with a matching mask such as
 * LL_TYPEMASK or LL_PRINT_MODEMASK. Several groups reuse the same numbers, so a value has meaning
 * only together with the command or option it is used with.
 */
using System;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// The struct carries no instance state, so a default LlConst value is empty and every constant
    /// is reached through the type name. Because consts are copied into the code that reads them at
    /// build time, a changed number only takes effect where that code is rebuilt, and since the
    /// type is internal, that code lies inside this assembly.
    /// </summary>
    internal struct LlConst
    {
        /// <summary>
        /// The value -1 sits just below the language block that follows, so a test such as value
        /// &gt;= CMBTLANG_GERMAN separates it from every listed language.
        /// </summary>
        public const int  CMBTLANG_DEFAULT =   -1 /* Let system decide               */;
        /* do not change order !!! */
        public const int  CMBTLANG_GERMAN = 0;
        /// <summary>
        /// The languages run with no gap from GERMAN = 0 to UKRAINIAN = 41, forty-two values in
        /// all. Inserting one in the middle would shift the number of every language after it.
        /// </summary>
        public const int  CMBTLANG_ENGLISH = 1;
        public const int  CMBTLANG_ARABIC = 2;
        public const int  CMBTLANG_AFRIKAANS = 3;
        public const int  CMBTLANG_ALBANIAN = 4;
        public const int  CMBTLANG_BASQUE = 5;
        public const int  CMBTLANG_BULGARIAN = 6;
        public const int  CMBTLANG_BYELORUSSIAN = 7;
        public const int  CMBTLANG_CATALAN = 8;
        public const int  CMBTLANG_CHINESE = 9;
        public const int  CMBTLANG_CROATIAN = 10;
        public const int  CMBTLANG_CZECH = 11;
        public const int  CMBTLANG_DANISH = 12;
        public const int  CMBTLANG_DUTCH = 13;
        public const int  CMBTLANG_ESTONIAN = 14;
        public const int  CMBTLANG_FAEROESE = 15;
        public const int  CMBTLANG_FARSI = 16;
        public const int  CMBTLANG_FINNISH = 17;
        public const int  CMBTLANG_FRENCH = 18;
        public const int  CMBTLANG_GREEK = 19;
        public const int  CMBTLANG_HEBREW = 20;
        public const int  CMBTLANG_HUNGARIAN = 21;
        public const int  CMBTLANG_ICELANDIC = 22;
        public const int  CMBTLANG_INDONESIAN = 23;
        public const int  CMBTLANG_ITALIAN = 24;
        public const int  CMBTLANG_JAPANESE = 25;
        public const int  CMBTLANG_KOREAN = 26;
        public const int  CMBTLANG_LATVIAN = 27;
        public const int  CMBTLANG_LITHUANIAN = 28;
        public const int  CMBTLANG_NORWEGIAN = 29;
        public const int  CMBTLANG_POLISH = 30;
        public const int  CMBTLANG_PORTUGUESE = 31;
        public const int  CMBTLANG_ROMANIAN = 32;
        public const int  CMBTLANG_RUSSIAN = 33;
        public const int  CMBTLANG_SLOVAK = 34;
        public const int  CMBTLANG_SLOVENIAN = 35;
        public const int  CMBTLANG_SERBIAN = 36;
        public const int  CMBTLANG_SPANISH = 37;
        public const int  CMBTLANG_SWEDISH = 38;
        public const int  CMBTLANG_THAI = 39;
        public const int  CMBTLANG_TURKISH = 40;
        public const int CMBTLANG_UKRAINIAN = 41;

        /*******************************
        flags... für LL_CMND_DEBUG
        *******************************/
        public const int LL_DEBUG_CMBTLL = 1;
        /// <summary>
        /// Each debug flag is its own power of two from 1 to 64, so flags combine with OR and are
        /// tested with AND. For example, LL_DEBUG_CMBTLL | LL_DEBUG_CMBTLL_LOGTOFILE is 65, and 65
        /// &amp; LL_DEBUG_CMBTLL_NOSTORAGE is 0.
        /// </summary>
        public const int LL_DEBUG_CMBTDWG = 2;
        public const int LL_DEBUG_CMBTLL_NOCALLBACKS = 4;
        public const int LL_DEBUG_CMBTLL_NOSTORAGE = 8;
        public const int LL_DEBUG_CMBTLL_NOWAITDLG = 16;
        public const int LL_DEBUG_CMBTLL_NOSYSINFO = 32;
        public const int LL_DEBUG_CMBTLL_LOGTOFILE = 64;

        /**************************
        nr... für LL_CMND_GETINFO
        **************************/
        /* LL_INFO_VERSION */
        public const int LL_VERSION_MAJOR = 1;
        /// <summary>
        /// Item numbers run 1 to 5 and then 11, 12 and 14. The numbers 6 to 10 and 13 have no
        /// constant here, so a loop over 1..14 would ask for items this list does not name.
        /// </summary>
        public const int LL_VERSION_MINOR = 2;
        public const int LL_VERSION_SERNO_LO = 3;
        public const int LL_VERSION_SERNO_HI = 4;
        public const int LL_VERSION_OEMNO = 5;
        public const int LL_VERSION_RESMAJOR = 11;
        public const int LL_VERSION_RESMINOR = 12;
        public const int LL_VERSION_RESLANGUAGE = 14;
        /// <summary>
        /// From here the block holds LL_CMND_ command numbers, each followed by the sub-values that
        /// go with it. For example, LL_CMND_TABLELINE is 10, and the table-line kinds after it
        /// number 0 to 5.
        /// </summary>
        public const int LL_CMND_DRAW_USEROBJ = 0;
        public const int LL_CMND_EDIT_USEROBJ = 1;
        public const int LL_CMND_TABLELINE = 10;
        /// <summary>
        /// HEADER through GROUPFOOTER use the same 0–5 numbering as the LL_TABLE_FIELD_ values
        /// below, so a line kind and a field kind with the same suffix have equal values.
        /// </summary>
        public const int LL_TABLE_LINE_HEADER = 0;
        public const int LL_TABLE_LINE_BODY = 1;
        public const int LL_TABLE_LINE_FOOTER = 2;
        public const int LL_TABLE_LINE_FILL = 3;
        public const int LL_TABLE_LINE_GROUP = 4;
        public const int LL_TABLE_LINE_GROUPFOOTER = 5;
        public const int LL_CMND_TABLEFIELD = 11;
        public const int LL_TABLE_FIELD_HEADER = 0;
        public const int LL_TABLE_FIELD_BODY = 1;
        public const int LL_TABLE_FIELD_FOOTER = 2;
        public const int LL_TABLE_FIELD_FILL = 3;
        public const int LL_TABLE_FIELD_GROUP = 4;
        public const int LL_TABLE_FIELD_GROUPFOOTER = 5;
        /// <summary>
        /// Command numbers fall in bands: 0–1 for user objects, 10–12 for table lines, fields and
        /// evaluation, 20–25 for object, page, project and group drawing, and 30–35 for help, menus
        /// and viewer items. No two LL_CMND_ constants in these bands share a value.
        /// </summary>
        public const int LL_CMND_EVALUATE = 12;
        public const int LL_CMND_OBJECT = 20;
        public const int LL_CMND_PAGE = 21;
        public const int LL_CMND_PROJECT = 22;
        public const int LL_CMND_DRAW_GROUP_BEGIN = 23;
        public const int LL_CMND_DRAW_GROUP_END = 24;
        public const int LL_CMND_DRAW_GROUPLINE = 25;
        /// <summary>
        /// The LL_RSP_GROUP_ values 0 to 3 are a separate set of answers that overlap command
        /// numbers (LL_RSP_GROUP_IMT and LL_CMND_DRAW_USEROBJ are both 0), so they must not be
        /// compared against LL_CMND_ values.
        /// </summary>
        public const int LL_RSP_GROUP_IMT = 0;
        public const int LL_RSP_GROUP_NEXTPAGE = 1;
        public const int LL_RSP_GROUP_OK = 2;
        public const int LL_RSP_GROUP_DRAWFOOTER = 3;
        public const int LL_CMND_HELP = 30;
        public const int LL_CMND_ENABLEMENU = 31;
        public const int LL_CMND_MODIFYMENU = 32;
        public const int LL_CMND_SELECTMENU = 33;
        public const int LL_CMND_GETVIEWERBUTTONSTATE = 34;
        public const int LL_CMND_VARHELPTEXT = 35;

        /**********************************
        nr... für LL_CMND_SET/GETDLGBOXMODE
        **********************************/
        /* flags */
        public const int LL_INFO_PRINTJOBSUPERVISION = 58;
        /// <summary>
        /// LL_INFO_METER (37) and LL_INFO_PRINTJOBSUPERVISION (58) take numbers from the same
        /// sequence as the commands and notifications, next to LL_CMND_VARHELPTEXT (35) and the
        /// 38–64 values further down. The LL_METERJOB_ values 1 to 3 are a separate set that goes
        /// with the meter item.
        /// </summary>
        public const int LL_INFO_METER = 37;
        public const int LL_METERJOB_LOAD = 1;
        public const int LL_METERJOB_SAVE = 2;
        public const int LL_METERJOB_CONSISTENCYCHECK = 3;


        /***********************************
        nr... für LL_CMND_NOTIFY
        ***********************************/
        public const int LL_NTFY_FAILSFILTER = 1000;
        /// <summary>
        /// Notification and query numbers mostly continue that shared sequence (38, 51, 63, 64, 76,
        /// 82–86, 99–110). LL_NTFY_FAILSFILTER jumps to 1000, far above the rest, and none of the
        /// shown command, info, notification or query numbers repeats another.
        /// </summary>
        public const int LL_NTFY_PROJECTLOADED = 63;
        public const int LL_QUERY_DESIGNERACTIONSTATE = 64;
        public const int LL_NTFY_VIEWERBTNCLICKED = 38;
        /// <summary>
        /// PREVIEW_PRINT_START, _PAGE and _END are consecutive (99, 100, 101), in the order their
        /// names give.
        /// </summary>
        public const int LL_NTFY_PREVIEW_PRINT_START = 99;
        public const int LL_NTFY_PREVIEW_PRINT_PAGE = 100;
        public const int LL_NTFY_PREVIEW_PRINT_END = 101;
        public const int LL_QUERY_OBJECT_NOT_SUPPORTED = 104;
        public const int LL_QUERY_REPLACE_FILESYSTEMITEM = 105;
        public const int LL_QUERY_HOSTIMPORT = 106;
        public const int LL_NTFY_PREVIEW_ACTIONRESULT = 107;


        /***********************************
        nr... für LL_CMND_DLGEXPR_VARBTN
        ***********************************/
        /* flags */
        public const int LL_CMND_DLGEXPR_VARBTN = 39;
        /// <summary>
        /// LL_CMND_DLGEXPR_VARBTN (39) and LL_CMND_HOSTPRINTER (40) take the next two numbers. The
        /// LL_PRN_ sub-codes 1 to 14 that follow come partly in pairs: orientation SET/GET is 3/4,
        /// physical page GET/SET is 11/12 and paper format GET/SET is 13/14.
        /// </summary>
        public const int LL_CMND_HOSTPRINTER = 40;
        public const int LL_PRN_CREATE_DC = 1;
        public const int LL_PRN_DELETE_DC = 2;
        public const int LL_PRN_SET_ORIENTATION = 3;
        public const int LL_PRN_GET_ORIENTATION = 4;
        public const int LL_PRN_EDIT = 5;
        public const int LL_PRN_GET_DEVICENAME = 6;
        public const int LL_PRN_GET_DRIVERNAME = 7;
        public const int LL_PRN_GET_PORTNAME = 8;
        public const int LL_PRN_RESET_DC = 9;
        public const int LL_PRN_COMPARE_PRINTER = 10;
        public const int LL_PRN_GET_PHYSPAGE = 11;
        public const int LL_PRN_SET_PHYSPAGE = 12;
        public const int LL_PRN_GET_PAPERFORMAT = 13;
        public const int LL_PRN_SET_PAPERFORMAT = 14;
        /// <summary>
        /// The values 41 and 50 bound a band lying between LL_CMND_HOSTPRINTER (40) and
        /// LL_NTFY_EXPRERROR (51). No other constant here uses a number from 42 to 49.
        /// </summary>
        public const int LL_OEM_TOOLBAR_START = 41;
        public const int LL_OEM_TOOLBAR_END = 50;
        public const int LL_NTFY_EXPRERROR = 51;
        /// <summary>
        /// The three DC-properties commands are consecutive, 52, 53 and 54, for the create,
        /// document and page stages their names give.
        /// </summary>
        public const int LL_CMND_CHANGE_DCPROPERTIES_CREATE = 52;
        public const int LL_CMND_CHANGE_DCPROPERTIES_DOC = 53;
        public const int LL_CMND_CHANGE_DCPROPERTIES_PAGE = 54;

        /***********************************
        nr... für LL_CMND_MODIFY_METAFILE
        ***********************************/
        /* flags */
        public const int LL_CMND_MODIFY_METAFILE    = 57;
        /// <summary>
        /// These values are listed out of numeric order (57, 61, 59, 76 …). Read by value, 58 is
        /// LL_INFO_PRINTJOBSUPERVISION, and 60 and 62 have no constant here.
        /// </summary>
        public const int LL_CMND_SAVEFILENAME       = 61;
        public const int LL_CMND_DELAYEDVALUE       = 59;
        public const int LL_NTFY_FRAMEHANDLE        = 76;
        public const int LL_NTFY_REPORTPARAMETERS_COLLECTED = 82;
        public const int LL_NTFY_REPORTPARAMETERS_COLLECTION_FINISHED = 109;
        public const int LL_NTFY_EXPORTERPAGEFINISHED = 83;
        public const int LL_NTFY_SAVEREPORTSTATEITEM = 85;
        public const int LL_NTFY_RESTOREREPORTSTATEITEM = 86;
        public const int LL_NTFY_EMF_PAGE = 102;
        /// <summary>
        /// LL_NTFY_EXPRERROR_EX (110) is a different number from LL_NTFY_EXPRERROR (51), so a check
        /// for one value does not match the other.
        /// </summary>
        public const int LL_NTFY_EXPRERROR_EX = 110;

        /****************
        cmbtll.99k
        ****************/
        public const int OBJECT_LIST = 2;
        public const int OBJECT_CARD = 3;


        /* nr... für LL_OPTION_OBJECTREPRESENTATIONCODE */
        /* a part of the objecttype used as return value for LlGetObjectType */

        public const int LL_PROJECT_LABEL = 1;
        public const int LL_PROJECT_LIST = 2;
        public const int LL_PROJECT_CARD = 3;
        /// <summary>
        /// The LL_OBJ_ kinds are ordinals 0 to 12, plus LL_OBJ_PAGE at 255, and all fit in one
        /// byte. They are plain numbers, not bits, so two kinds cannot be combined with OR.
        /// </summary>
        public const int LL_OBJ_MARKER = 0;
        public const int LL_OBJ_TEXT = 1;
        public const int LL_OBJ_RECT = 2;
        public const int LL_OBJ_LINE = 3;
        public const int LL_OBJ_BARCODE = 4;
        public const int LL_OBJ_DRAWING = 5;
        public const int LL_OBJ_TABLE = 6;
        public const int LL_OBJ_TEMPLATE = 7;
        public const int LL_OBJ_ELLIPSE = 8;
        public const int LL_OBJ_GROUP = 9;
        public const int LL_OBJ_RTF = 10;
        public const int LL_OBJ_LLX = 11;
        public const int LL_OBJ_INPUT = 12;
        public const int LL_OBJ_PAGE = 255;
        /// <summary>
        /// LL_TYPEMASK is 0x7FF00000, covering bits 20 to 30. Each type base below is one bit
        /// inside it: LL_BARCODE 0x40000000, LL_DRAWING 0x20000000, LL_TEXT 0x10000000, LL_NUMERIC
        /// 0x08000000, LL_DATE 0x04000000, LL_BOOLEAN 0x02000000, LL_RTF 0x01000000, LL_HTML
        /// 0x00800000, LL_PDF 0x00400000 and LL_LLXOBJECT 0x00100000. Bit 31 stays clear, so the
        /// values remain positive ints.
        /// </summary>
        public const int LL_TYPEMASK = 2146435072;
        /// <summary>
        /// The five table-field bits run from 2048 (0x0800) to 32768 (0x8000), one bit each, and
        /// 2048 + 4096 + 8192 + 16384 + 32768 = 63488 gives the value of LL_TABLE_FIELDTYPEMASK.
        /// All of them lie below 0x00100000, so they never overlap LL_TYPEMASK.
        /// </summary>
        public const int LL_TABLE_FOOTERFIELD = 32768;
        public const int LL_TABLE_GROUPFIELD = 16384;
        public const int LL_TABLE_HEADERFIELD = 8192;
        public const int LL_TABLE_BODYFIELD = 4096;
        public const int LL_TABLE_GROUPFOOTERFIELD = 2048;
        public const int LL_TABLE_FIELDTYPEMASK = 63488; /* LL_TABLE_FOOTERFIELD|LL_TABLE_GROUPFIELD|LL_TABLE_HEADERFIELD|LL_TABLE_BODYFIELD|LL_TABLE_GROUPFOOTERFIELD */
        /// <summary>
        /// A barcode type is LL_BARCODE (0x40000000) plus a method number in the low byte. For
        /// LL_BARCODE_CODE128 = 1073741837, value &amp; LL_TYPEMASK gives LL_BARCODE and value
        /// &amp; LL_BARCODE_METHODMASK gives 13. LL_BARCODE_EAN13 has method 0 and so equals
        /// LL_BARCODE itself.
        /// </summary>
        public const int LL_BARCODE = 1073741824;
        public const int LL_BARCODE_EAN13 = 1073741824;
        public const int LL_BARCODE_EAN8 = 1073741825;
        public const int LL_BARCODE_UPCA = 1073741826;
        public const int LL_BARCODE_UPCE = 1073741827;
        public const int LL_BARCODE_3OF9 = 1073741828;
        public const int LL_BARCODE_25INDUSTRIAL = 1073741829;
        public const int LL_BARCODE_25INTERLEAVED = 1073741830;
        public const int LL_BARCODE_25DATALOGIC = 1073741831;
        public const int LL_BARCODE_25MATRIX = 1073741832;
        public const int LL_BARCODE_POSTNET = 1073741833;
        public const int LL_BARCODE_FIM = 1073741834;
        public const int LL_BARCODE_CODABAR = 1073741835;
        public const int LL_BARCODE_EAN128 = 1073741836;
        public const int LL_BARCODE_CODE128 = 1073741837;
        public const int LL_BARCODE_DP_LEITCODE = 1073741838;
        public const int LL_BARCODE_DP_IDENTCODE = 1073741839;
        public const int LL_BARCODE_GERMAN_PARCEL = 1073741840;
        public const int LL_BARCODE_CODE93 = 1073741841;
        public const int LL_BARCODE_MSI = 1073741842;
        public const int LL_BARCODE_CODE11 = 1073741843;
        public const int LL_BARCODE_MSI_10_CD = 1073741844;
        public const int LL_BARCODE_MSI_10_10 = 1073741845;
        public const int LL_BARCODE_MSI_11_10 = 1073741846;
        public const int LL_BARCODE_MSI_PLAIN = 1073741847;
        public const int LL_BARCODE_EAN14 = 1073741848;
        public const int LL_BARCODE_UCC14 = 1073741849;
        public const int LL_BARCODE_CODE39 = 1073741850;
        public const int LL_BARCODE_CODE39_CRC43 = 1073741851;
        public const int LL_BARCODE_PZN = 1073741852;
        public const int LL_BARCODE_CODE39_EXT = 1073741853;
        public const int LL_BARCODE_JAPANESE_POSTAL = 1073741854;
        public const int LL_BARCODE_RM4SCC = 1073741855;
        public const int LL_BARCODE_RM4SCC_CRC = 1073741856;
        public const int LL_BARCODE_SSCC = 1073741857;
        public const int LL_BARCODE_ISBN = 1073741858;
        /// <summary>
        /// LL_BARCODE_LLXSTART is method 64 and equals LL_BARCODE_PDF417. The methods above it stop
        /// at 34 (ISBN), and methods 64 to 70 (up to QRCODE) form a second band.
        /// </summary>
        public const int LL_BARCODE_LLXSTART = 1073741888;
        public const int LL_BARCODE_PDF417 = 1073741888;
        public const int LL_BARCODE_MAXICODE = 1073741889;
        public const int LL_BARCODE_MAXICODE_UPS = 1073741890;
        public const int LL_BARCODE_JAPAN_POSTAL = 1073741891;
        public const int LL_BARCODE_DATAMATRIX = 1073741892;
        public const int LL_BARCODE_AZTEC = 1073741893;
        public const int LL_BARCODE_QRCODE = 1073741894;


        /// <summary>
        /// This mask keeps the low byte, 0 to 255, which holds the method number. Anything from 256
        /// upward, such as the text flags just below, is cut off by it.
        /// </summary>
        public const int LL_BARCODE_METHODMASK = 255;
        /* LL_OBJ_BARCODE += 0x00000100L, + LL_OID_IS|WITH|WITHOUT TEXT ! */
        public const int LL_BARCODE_WITHTEXT = 256;
        public const int LL_BARCODE_WITHOUTTEXT = 512;
        public const int LL_BARCODE_TEXTDONTCARE = 0;
        /// <summary>
        /// Drawing types follow the same pattern, with base 0x20000000 and methods 0 to 7
        /// (LL_DRAWING_HDIB = 536870919 is method 7). LL_DRAWING_METHODMASK is the same 255 as the
        /// barcode mask.
        /// </summary>
        public const int LL_DRAWING = 536870912;
        public const int LL_DRAWING_HMETA = 536870913;
        public const int LL_DRAWING_USEROBJ = 536870914;
        public const int LL_DRAWING_USEROBJ_DLG = 536870915;
        public const int LL_DRAWING_HBITMAP = 536870916;
        public const int LL_DRAWING_HICON = 536870917;
        public const int LL_DRAWING_HEMETA = 536870918;
        public const int LL_DRAWING_HDIB = 536870919;
        public const int LL_DRAWING_METHODMASK = 255; /*  0x000000FFL maskiert oberes Byte weg */
        /// <summary>
        /// Both limits are 10000, and the two axes share the same bound.
        /// </summary>
        public const int LL_META_MAXX = 10000;
        public const int LL_META_MAXY = 10000;
        /// <summary>
        /// Text (0x10000000) and numeric (0x08000000) types use method 0 for the plain form, so
        /// LL_TEXT equals LL_TEXT_ALLOW_WORDWRAP. The word-wrap methods run 0 to 2, and
        /// LL_NUMERIC_LOCALIZED is method 1.
        /// </summary>
        public const int LL_TEXT = 268435456;
        public const int LL_TEXT_ALLOW_WORDWRAP = 268435456;
        public const int LL_TEXT_DENY_WORDWRAP = 268435457;
        public const int LL_TEXT_FORCE_WORDWRAP = 268435458;
        public const int LL_NUMERIC = 134217728;
        public const int LL_NUMERIC_LOCALIZED = 134217729;
        /// <summary>
        /// LL_DATE_DELPHI, LL_DATE_MS and LL_DATE_OLE are all 67108866 (method 2), so a received
        /// value cannot tell them apart. Methods run up to 8 for LL_DATE_LOCALIZED and are read
        /// with LL_DATE_METHODMASK.
        /// </summary>
        public const int LL_DATE = 67108864;
        public const int LL_DATE_DELPHI_1 = 67108865;
        public const int LL_DATE_DELPHI = 67108866;
        public const int LL_DATE_MS = 67108866;
        public const int LL_DATE_OLE = 67108866;
        public const int LL_DATE_VFOXPRO = 67108867;
        public const int LL_DATE_DMY = 67108868;
        public const int LL_DATE_MDY = 67108869;
        public const int LL_DATE_YMD = 67108870;
        public const int LL_DATE_YYYYMMDD = 67108871;
        public const int LL_DATE_LOCALIZED = 67108872;
        public const int LL_DATE_METHODMASK = 255;
        /// <summary>
        /// LL_BOOLEAN, LL_RTF, LL_HTML, LL_PDF and LL_LLXOBJECT define only the base bit, with no
        /// method members here. Bit 21 (0x00200000) inside LL_TYPEMASK has no constant.
        /// </summary>
        public const int LL_BOOLEAN = 33554432;
        public const int LL_RTF = 16777216;
        public const int LL_HTML = 8388608;
        public const int LL_PDF = 4194304;
        public const int LL_LLXOBJECT = 1048576;

        /***********************************
        nr... für LL_CMND_FILEDLG
        ***********************************/
        /* flags (combinable) */
        public const int LL_FIXEDNAME = 32768;
        public const int LL_NOSAVEAS = 16384;
        public const int LL_EXPRCONVERTQUIET = 4096;
        public const int LL_NONAMEINTITLE = 2048;
        /// <summary>
        /// The four choices 0 to 3 use exactly the two bits of LL_PRVOPT_PRN_ASSIGNMASK (3), so
        /// value &amp; 3 extracts the choice.
        /// </summary>
        public const int LL_PRVOPT_PRN_USEDEFAULT = 0;
        public const int LL_PRVOPT_PRN_ASKPRINTERIFNEEDED = 1;
        public const int LL_PRVOPT_PRN_ASKPRINTERALWAYS = 2;
        public const int LL_PRVOPT_PRN_ALWAYSUSEDEFAULT = 3;
        public const int LL_PRVOPT_PRN_ASSIGNMASK = 3;


        /* 4.1: allow preselection of pages to be printed:
        CAUTION: LL_OPTION_COPIES and LL_OPTION_PAGE are the ONLY
        */
        public const int LL_OPTION_COPIES = 0;
        public const int LL_OPTION_STARTPAGE = 1;

        /* pseudo preselected options! */
        public const int LL_OPTION_PAGE = 1;
        public const int LL_OPTION_OFFSET = 2;
        public const int LL_OPTION_COPIES_SUPPORTED = 3;
        public const int LL_OPTION_FIRSTPAGE = 5;
        public const int LL_OPTION_LASTPAGE = 6;
        public const int LL_OPTION_JOBPAGES = 7;
        public const int LL_OPTION_PRINTORDER = 8;

        /* LL_OPTION_PRINTERCONFIG */
        /***********************************
          LlPrint used integer return values
        ***********************************/
        public const int LL_PRNOPT_COPIES = 0;
        /// <summary>
        /// The value -32768 is the smallest 16-bit signed number and is shared by LL_COPIES_HIDE
        /// and LL_PAGE_HIDE. It lies far from any real copy count or page number.
        /// </summary>
        public const int LL_COPIES_HIDE = -32768;
        public const int LL_PRNOPT_STARTPAGE = 1;
        public const int LL_PRNOPT_PAGE = 1;
        public const int LL_PAGE_HIDE = -32768;
        public const int LL_PRNOPT_OFFSET = 2;
        public const int LL_PRNOPT_COPIES_SUPPORTED = 3;
        public const int LL_PRNOPT_UNITS = 4;
        /// <summary>
        /// Units 0 to 7 are plain choices, not flags: three millimetre fractions, two inch
        /// fractions and three system defaults. They are not sorted by precision, since MM_DIV_100
        /// (5) comes after SYSDEFAULT_LORES (4).
        /// </summary>
        public const int LL_UNITS_MM_DIV_10 = 0;
        public const int LL_UNITS_INCH_DIV_100 = 1;
        public const int LL_UNITS_INCH_DIV_1000 = 2;
        public const int LL_UNITS_SYSDEFAULT = 3;
        public const int LL_UNITS_SYSDEFAULT_LORES = 4;
        public const int LL_UNITS_MM_DIV_100 = 5;
        public const int LL_UNITS_MM_DIV_1000 = 6;
        public const int LL_UNITS_SYSDEFAULT_HIRES = 7;
        public const int LL_PRNOPT_FIRSTPAGE = 5;
        public const int LL_PRNOPT_LASTPAGE = 6;
        public const int LL_PRNOPT_JOBPAGES = 7;
        public const int LL_PRNOPT_PRINTORDER = 8;
        /// <summary>
        /// The four print orders 0 to 3 are values for LL_PRNOPT_PRINTORDER (8).
        /// LL_PRNOPT_PRINTORDER_P1 and _P2 are separate option numbers, 9 and 10.
        /// </summary>
        public const int LL_PRINTORDER_HORZ_LTRB = 0;
        public const int LL_PRINTORDER_VERT_LTRB = 1;
        public const int LL_PRINTORDER_HORZ_RBLT = 2;
        public const int LL_PRINTORDER_VERT_RBLT = 3;
        public const int LL_PRNOPT_PRINTORDER_P1 = 9;
        public const int LL_PRNOPT_PRINTORDER_P2 = 10;
        public const int LL_PRNOPT_DEFPRINTERINSTALLED = 11;
        /// <summary>
        /// Its value 12 is the next option number after 11, not the OR of the four LL_DESTINATION_
        /// flags, which would be 15.
        /// </summary>
        public const int LL_PRNOPT_PRINTDLG_DESTMASK = 12;
        public const int LL_PRNOPT_USEMEMORYMETAFILE = 22;
        /// <summary>
        /// Destinations are single bits, so several combine. For example, LL_DESTINATION_PRN |
        /// LL_DESTINATION_FILE is 5, and 5 &amp; LL_DESTINATION_PRV is 0.
        /// </summary>
        public const int LL_DESTINATION_PRN = 1;
        public const int LL_DESTINATION_PRV = 2;
        public const int LL_DESTINATION_FILE = 4;
        public const int LL_DESTINATION_EXTERN = 8;
        public const int LL_PRNOPT_PRINTDLG_DEST = 13;
        public const int LL_PRNOPT_PRINTDLG_ONLYPRINTERCOPIES = 14;
        public const int LL_PRNOPT_JOBID = 17;

        /// <summary>
        /// String print options use their own 0–3 numbering, apart from the integer LL_PRNOPT_
        /// numbers that also start at 0.
        /// </summary>
        public const int LL_PRNOPTSTR_PRINTDST_FILENAME = 0;
        public const int LL_PRNOPTSTR_EXPORTDESCR = 1;
        public const int LL_PRNOPTSTR_EXPORT = 2;
        public const int LL_PRNOPTSTR_PRINTJOBNAME = 3;


        /***********************************
        nr... für LlPrintSetBoxText
        ***********************************/
        public const int LL_PRINT_V1POINTX = 0;
        /// <summary>
        /// The mode values sit in bits 8 to 11, and LL_PRINT_MODEMASK is 256 + 512 + 1024 + 2048 =
        /// 3840. LL_PRINT_PREVIEW and LL_PRINT_STORAGE are both 512, and LL_PRINT_USERSELECT and
        /// LL_PRINT_EXPORT are both 2048, so each pair cannot be told apart.
        /// </summary>
        public const int LL_PRINT_NORMAL = 256;
        public const int LL_PRINT_PREVIEW = 512;
        public const int LL_PRINT_STORAGE = 512;
        public const int LL_PRINT_FILE = 1024;
        public const int LL_PRINT_USERSELECT = 2048;
        public const int LL_PRINT_EXPORT = 2048;
        public const int LL_PRINT_MODEMASK = 3840;
        /// <summary>
        /// MULTIPLE_JOBS, KEEPJOB and FILENAME_IS_HGLOBAL (4096, 8192, 16384) lie above
        /// LL_PRINT_MODEMASK, so they combine with a mode without disturbing it. For example,
        /// LL_PRINT_EXPORT | LL_PRINT_KEEPJOB is 10240, and 10240 &amp; LL_PRINT_MODEMASK gives
        /// back 2048.
        /// </summary>
        public const int LL_PRINT_MULTIPLE_JOBS = 4096;
        public const int LL_PRINT_KEEPJOB = 8192;
        public const int LL_PRINT_FILENAME_IS_HGLOBAL = 16384;
        /* LL_PRINT_FILENAME_IS_HGLOBAL makes sense together with LL_PRINT_FILE
        if you use it, you can pass a HGLOBAL for the result data (memory instead of file)
        If it is non-zero, you are responsible to free this memory
        */

        public const int LL_BOXTYPE_NORMALMETER = 0;
        /// <summary>
        /// Box types are ordinals 0 to 7, with LL_BOXTYPE_NONE at -1. The blank line before STDWAIT
        /// only separates lines, since the numbers continue from 5 to 6 without a break.
        /// </summary>
        public const int LL_BOXTYPE_BRIDGEMETER = 1;
        public const int LL_BOXTYPE_NORMALWAIT = 2;
        public const int LL_BOXTYPE_BRIDGEWAIT = 3;
        public const int LL_BOXTYPE_EMPTYWAIT = 4;
        public const int LL_BOXTYPE_EMPTYABORT = 5;

        public const int LL_BOXTYPE_STDWAIT = 6;
        public const int LL_BOXTYPE_STDABORT = 7;
        public const int LL_BOXTYPE_NONE = -1;

        /* LL_FILE_OFNFLAGS */
        public const int LL_FILE_ALSONEW = 32768;

        /********************************************************
        Flags für den IN/OUT-Parameter von LlDefineFunction()/LlDefineVariable()
        ********************************************************/
        public const int LL_FCTPARATYPE_DOUBLE = 0x0001;
        /// <summary>
        /// Parameter types are single bits from 0x01 to 0x20, and LL_FCTPARATYPE_ALL (0x3F) is
        /// their OR. A parameter that accepts a string or a bool is therefore 0x04 | 0x08 = 0x0C.
        /// </summary>
        public const int LL_FCTPARATYPE_DATE = 0x0002;
        public const int LL_FCTPARATYPE_STRING = 0x0004;
        public const int LL_FCTPARATYPE_BOOL = 0x0008;
        public const int LL_FCTPARATYPE_DRAWING = 0x0010;
        public const int LL_FCTPARATYPE_BARCODE = 0x0020;
        public const int LL_FCTPARATYPE_ALL = 0x003F;

        /// <summary>
        /// PARA1 to PARA4 put a position 1–4 under the 0x8000 bit, and SAME is 0x8000 | 0x3F. Only
        /// the 0x8000 bit separates these from the plain type bits, because PARA1's low bits equal
        /// LL_FCTPARATYPE_DOUBLE.
        /// </summary>
        public const int LL_FCTPARATYPE_PARA1 = 0x8001;
        public const int LL_FCTPARATYPE_PARA2 = 0x8002;
        public const int LL_FCTPARATYPE_PARA3 = 0x8003;
        public const int LL_FCTPARATYPE_PARA4 = 0x8004;
        public const int LL_FCTPARATYPE_SAME  = 0x803F;

        /********************************************************
        Rückgabewerte für LlExprType()
        ********************************************************/
        public const int LL_EXPRTYPE_DOUBLE = 1;
        /// <summary>
        /// These are ordinals, not flags, in the same order as the LL_FCTPARATYPE_ bits. For
        /// example, LL_EXPRTYPE_STRING is 3 where LL_FCTPARATYPE_STRING is 1 &lt;&lt; (3 - 1) = 4,
        /// and LL_EXPRTYPE_BARCODE is 6 where the bit is 32.
        /// </summary>
        public const int LL_EXPRTYPE_DATE = 2;
        public const int LL_EXPRTYPE_STRING = 3;
        public const int LL_EXPRTYPE_BOOL = 4;
        public const int LL_EXPRTYPE_DRAWING = 5;
        public const int LL_EXPRTYPE_BARCODE = 6;


        /****************************************************************
        IO-Mode für LlSetOption/LlGetOption
        ****************************************************************/
        /* nr */
        public const int LL_OPTION_NEWEXPRESSIONS = 0;
        /// <summary>
        /// Option numbers are listed mostly by value but with gaps (12, 16, 17, 24, 39, 45 and
        /// others have no constant). LL_OPTION_LLXINTERFACE (53) is placed beside 0–2.
        /// </summary>
        public const int LL_OPTION_ONLYONETABLE = 1;
        public const int LL_OPTION_TABLE_COLORING = 2;
        public const int LL_OPTION_LLXINTERFACE = 53;
        /// <summary>
        /// LL_COLORING_ values 0 to 2 are settings for LL_OPTION_TABLE_COLORING, not option
        /// numbers, and they repeat values that also name options.
        /// </summary>
        public const int LL_COLORING_LL = 0;
        public const int LL_COLORING_PROGRAM = 1;
        public const int LL_COLORING_DONTCARE = 2;

        public const int LL_OPTION_SUPERVISOR = 3;
        /* 4.1 new */
        public const int LL_OPTION_UNITS = 4;
        public const int LL_OPTION_TABSTOPS = 5;
        public const int LL_TABS_DELETE = 0;
        public const int LL_TABS_EXPAND = 1;

        public const int LL_OPTION_CALLBACKMASK = 6;
        /// <summary>
        /// Callback mask bits run from 0x40000000 down to 0x02000000, one bit each, so a mask for
        /// page and project callbacks is LL_CB_PAGE | LL_CB_PROJECT = 1610612736. They are
        /// numerically the same as the type bases LL_BARCODE through LL_BOOLEAN, so a value alone
        /// does not show which set it came from.
        /// </summary>
        public const int LL_CB_PAGE = 1073741824;
        public const int LL_CB_PROJECT = 536870912;
        public const int LL_CB_OBJECT = 268435456;
        public const int LL_CB_HELP = 134217728;
        public const int LL_CB_TABLELINE = 67108864;
        public const int LL_CB_TABLEFIELD = 33554432;
        public const int LL_OPTION_CALLBACKPARAMETER = 7;
        public const int LL_OPTION_HELPAVAILABLE = 8;
        /* 4.2 options */
        public const int LL_OPTION_SORTVARIABLES = 9;
        public const int LL_OPTION_SUPPORTPAGEBREAK = 10;
        public const int LL_OPTION_SHOWPREDEFVARS = 11;
        public const int LL_OPTION_USEHOSTPRINTER = 13;
        public const int LL_OPTION_EXTENDEDEVALUATION = 14;
        public const int LL_OPTION_TABREPRESENTATIONCODE = 15;
        public const int LL_OPTION_METRIC = 18;
        public const int LL_OPTION_ADDVARSTOFIELDS = 19;
        public const int LL_OPTION_MULTIPLETABLELINES = 20;
        public const int LL_OPTION_CONVERTCRLF = 21;
        public const int LL_OPTION_WIZ_FILENEW = 22;
        public const int LL_OPTION_RETREPRESENTATIONCODE = 23;
        public const int LL_OPTION_PRVZOOM_PERC = 25;
        public const int LL_OPTION_PRVRECT_LEFT = 26;
        public const int LL_OPTION_PRVRECT_TOP = 27;
        public const int LL_OPTION_PRVRECT_WIDTH = 28;
        public const int LL_OPTION_PRVRECT_HEIGHT = 29;
        public const int LL_OPTION_STORAGESYSTEM = 30;
        /// <summary>
        /// LL_STG_COMPAT4 and LL_STG_STORAGE (0 and 1) are the two settings of
        /// LL_OPTION_STORAGESYSTEM just above them.
        /// </summary>
        public const int LL_STG_COMPAT4 = 0;
        public const int LL_STG_STORAGE = 1;
        public const int LL_OPTION_COMPRESSSTORAGE = 31;
        public const int LL_OPTION_NOPARAMETERCHECK = 32;
        public const int LL_OPTION_NONOTABLECHECK = 33;
        public const int LL_OPTION_DRAWFOOTERLINEONPRINT = 34;
        public const int LL_OPTION_PRVZOOM_LEFT = 35;
        public const int LL_OPTION_PRVZOOM_TOP = 36;
        public const int LL_OPTION_PRVZOOM_WIDTH = 37;
        public const int LL_OPTION_PRVZOOM_HEIGHT = 38;
        public const int LL_OPTION_SPACEOPTIMIZATION = 40;
        public const int LL_OPTION_REALTIME = 41;
        public const int LL_OPTION_AUTOMULTIPAGE = 42;
        public const int LL_OPTION_USEBARCODESIZES = 43;
        public const int LL_OPTION_MAXRTFVERSION = 44;
        public const int LL_OPTION_VARSCASESENSITIVE = 46;
        public const int LL_OPTION_DELAYTABLEHEADER = 47;
        public const int LL_OPTION_OFNDIALOG_EXPLORER = 48;
        public const int LL_OPTION_EMFRESOLUTION = 49;
        public const int LL_OPTION_SETCREATIONINFO = 50;
        public const int LL_OPTION_XLATVARNAMES = 51;
        public const int LL_OPTION_LANGUAGE = 52;
        public const int LL_OPTION_PHANTOMSPACEREPRESENTATIONCODE = 54;
        public const int LL_OPTION_LOCKNEXTCHARREPRESENTATIONCODE = 55;
        public const int LL_OPTION_EXPRSEPREPRESENTATIONCODE = 56;
        public const int LL_OPTION_DEFPRINTERINSTALLED = 57;
        public const int LL_OPTION_CALCSUMVARSONINVISIBLELINES = 58;
        /// <summary>
        /// Option numbers jump from 58 to 107 and 115–118 here, then return to 59 on the following
        /// lines. Finding an unused number means checking the whole struct, including the later
        /// block from 99 to 299.
        /// </summary>
        public const int LL_OPTION_CALC_SUMVARS_ON_PARTIAL_LINES = 107;
        public const int LL_OPTION_PROJECTBACKUP = 115;
        public const int LL_OPTION_ERR_ON_FILENOTFOUND = 116;
        public const int LL_OPTION_NOFAXVARS = 117;
        public const int LL_OPTION_NOMAILVARS = 118;

        public const int LL_OPTION_NOFOOTERPAGEWRAP = 59;
        public const int LL_OPTION_IMMEDIATELASTPAGE = 64;
        public const int LL_OPTION_LCID = 65;
        public const int LL_OPTION_TEXTQUOTEREPRESENTATIONCODE = 66;
        public const int LL_OPTION_SCALABLEFONTSONLY = 67;
        public const int LL_OPTION_NOTIFICATIONMESSAGEHWND = 68;
        public const int LL_OPTION_DEFDEFFONT = 69;
        public const int LL_OPTION_CODEPAGE = 70;
        public const int LL_OPTION_FORCEFONTCHARSET = 71;
        public const int LL_OPTION_COMPRESSRTF = 72;
        public const int LL_OPTION_ALLOW_LLX_EXPORTERS = 74;
        public const int LL_OPTION_SUPPORTS_PRNOPTSTR_EXPORT = 75;
        public const int LL_OPTION_DEBUGFLAG = 76;
        public const int LL_OPTION_SKIPRETURNATENDOFRTF = 77;
        public const int LL_OPTION_INTERCHARSPACING = 78;
        public const int LL_OPTION_INCLUDEFONTDESCENT = 79;
        public const int LL_OPTION_RESOLUTIONCOMPATIBLETO9X = 80;
        public const int LL_OPTION_USECHARTFIELDS = 81;
        public const int LL_OPTION_OFNDIALOG_NOPLACESBAR = 82;
        public const int LL_OPTION_SKETCH_COLORDEPTH = 83;
        /// <summary>
        /// From LL_OPTION_INCREMENTAL_PREVIEW the numbers jump to 135–144, with gaps at 136, 137,
        /// 140 and 142.
        /// </summary>
        public const int LL_OPTION_INCREMENTAL_PREVIEW = 135;
        public const int LL_OPTION_SUPPORT_HUGESTORAGEFS = 138;
        public const int LL_OPTION_NOAUTOPROPERTYCORRECTION = 139;
        public const int LL_OPTION_DESIGNERPREVIEWPARAMETER = 141;
        public const int LL_OPTION_DESIGNEREXPORTPARAMETER = 143;
        public const int LL_OPTION_DESIGNERPRINT_SINGLETHREADED = 144;
        
        
        /// <summary>
        /// LL_OPTION_RESERVED shares the value 1000 with LL_NTFY_FAILSFILTER, though the two belong
        /// to different sets.
        /// </summary>
        public const int LL_OPTION_RESERVED = 1000;


        public const int LL_OPTION_TRANSLATIONFLAGS = 315;

        /****************************************************************
        IO-Mode für LlSetOptionString/LlGetOptionString
        ****************************************************************/
        /* nr */
        public const int LL_OPTIONSTR_LABEL_PRJEXT = 0;
        /// <summary>
        /// The first nine string options form three groups of three, in LABEL, CARD, LIST order,
        /// each holding PRJEXT, PRVEXT, PRNEXT. So the number is 3 × group + slot; for example,
        /// LL_OPTIONSTR_LIST_PRVEXT = 3 × 2 + 1 = 7. The project descriptions 29–31 keep the same
        /// LABEL, CARD, LIST order.
        /// </summary>
        public const int LL_OPTIONSTR_LABEL_PRVEXT = 1;
        public const int LL_OPTIONSTR_LABEL_PRNEXT = 2;
        public const int LL_OPTIONSTR_CARD_PRJEXT = 3;
        public const int LL_OPTIONSTR_CARD_PRVEXT = 4;
        public const int LL_OPTIONSTR_CARD_PRNEXT = 5;
        public const int LL_OPTIONSTR_LIST_PRJEXT = 6;
        public const int LL_OPTIONSTR_LIST_PRVEXT = 7;
        public const int LL_OPTIONSTR_LIST_PRNEXT = 8;
        public const int LL_OPTIONSTR_LLXPATHLIST = 12;
        /// <summary>
        /// The value 13 follows LL_OPTIONSTR_LLXPATHLIST (12) directly, and 9 to 11 have no
        /// constant.
        /// </summary>
        public const int LL_OPTIONSTR_intDATEFORMAT = 13;
        public const int LL_OPTIONSTR_DECIMAL = 14;
        public const int LL_OPTIONSTR_THOUSAND = 15;
        public const int LL_OPTIONSTR_CURRENCY = 16;
        public const int LL_OPTIONSTR_EXPORTS_AVAILABLE = 17;
        public const int LL_OPTIONSTR_EXPORTS_ALLOWED = 18;
        public const int LL_OPTIONSTR_DEFDEFFONT = 19;
        public const int LL_OPTIONSTR_EXPORTFILELIST = 20;
        /// <summary>
        /// Mail fields 24–27 are consecutive in the order TO, CC, BCC, SUBJECT, and 21 to 23 have
        /// no constant.
        /// </summary>
        public const int LL_OPTIONSTR_MAILTO = 24;
        public const int LL_OPTIONSTR_MAILTO_CC = 25;
        public const int LL_OPTIONSTR_MAILTO_BCC = 26;
        public const int LL_OPTIONSTR_MAILTO_SUBJECT = 27;
        public const int LL_OPTIONSTR_SAVEAS_PATH = 28;
        public const int LL_OPTIONSTR_LABEL_PRJDESCR = 29;
        public const int LL_OPTIONSTR_CARD_PRJDESCR = 30;
        public const int LL_OPTIONSTR_LIST_PRJDESCR = 31;
        public const int LL_OPTIONSTR_LLFILEDESCR = 32;
        public const int LL_OPTIONSTR_PROJECTPASSWORD = 33;

        /// <summary>
        /// After 33 the listing skips to 43. The fax strings 34–39 appear further down, and 40–42,
        /// 45 and 50 have no constant.
        /// </summary>
        public const int LL_OPTIONSTR_LOGFILEPATH = 43;
        public const int LL_OPTIONSTR_LICENSINGINFO = 44;
        public const int LL_OPTIONSTR_PREVIEWFILENAME = 46;
        public const int LL_OPTIONSTR_EXPORTS_ALLOWED_IN_PREVIEW = 47;
        public const int LL_OPTIONSTR_HELPFILENAME = 48;
        public const int LL_OPTIONSTR_NULLVALUE = 49;

        /// <summary>
        /// Fax fields 34 to 39 are consecutive: recipient name and number, queue, then sender name,
        /// company and department.
        /// </summary>
        public const int LL_OPTIONSTR_FAX_RECIPNAME = 34;
        public const int LL_OPTIONSTR_FAX_RECIPNUMBER = 35;
        public const int LL_OPTIONSTR_FAX_QUEUENAME = 36;
        public const int LL_OPTIONSTR_FAX_SENDERNAME = 37;
        public const int LL_OPTIONSTR_FAX_SENDERCOMPANY = 38;
        public const int LL_OPTIONSTR_FAX_SENDERDEPT = 39;

        public const int LL_OPTIONSTR_ORIGINALPROJECTFILENAME = 51;

        /// <summary>
        /// Minimize is -1 and maximize -2, and no other negative system command is named here.
        /// </summary>
        public const int LL_SYSCOMMAND_MINIMIZE = -1;
        public const int LL_SYSCOMMAND_MAXIMIZE = -2;
        /* andere negative SysCommand-Werte werden direkt mit ::SendMessage(.., WM_SYSCOMMAND, ..) weitergeleitet */

        /* LL_OPTION_DLGBOXMODE: flags (combinable) for xxxset(option) + xxxget(option)!  */
        public const int LL_DLGBOXMODE_3DBUTTONS = 32768;
        public const int LL_DLGBOXMODE_3DFRAME2 = 16384;
        public const int LL_DLGBOXMODE_3DFRAME = 4096;
        public const int LL_DLGBOXMODE_NOBITMAPS = 8192;
        public const int LL_DLGBOXMODE_DONTCARE = 0;
        public const int LL_DLGBOXMODE_SAA = 1;
        public const int LL_DLGBOXMODE_ALT1 = 2;
        public const int LL_DLGBOXMODE_ALT2 = 3;
        public const int LL_DLGBOXMODE_ALT3 = 4;
        public const int LL_DLGBOXMODE_ALT4 = 5;
        public const int LL_DLGBOXMODE_ALT5 = 6;
        public const int LL_DLGBOXMODE_ALT6 = 7;
        public const int LL_DLGBOXMODE_ALT7 = 8;
        public const int LL_DLGBOXMODE_ALT8 = 9;
        public const int LL_DLGBOXMODE_ALT9 = 10;
        public const int LL_DLGBOXMODE_ALT10 = 11;
        public const int LL_DLGBOXMODE_TOOLTIPS98 = 2048;

        /***********************************
        nr... für LlConvertControl
        ***********************************/
        /* flags */
        public const int LL_CTL_ADDTOSYSMENU = 0x04;
        /// <summary>
        /// The LL_CTL_ flags are separate bits (0x04, 0x10 and 0x10000), so any subset can be
        /// OR-ed. Bits 0x01, 0x02 and 0x08 have no constant here.
        /// </summary>
        public const int LL_CTL_ALSOCHILDREN = 0x10;
        public const int LL_CTL_CONVERTCONTROLS = 65536;

		// LL 23
		public const int LL_GROUP_ALWAYSFOOTER			= 0x40000000;

        /// <summary>
        /// Save (1) and restore (2) are distinct values, one per direction.
        /// </summary>
        public const int LL_PRINTERCONFIG_SAVE = 1;
		public const int LL_PRINTERCONFIG_RESTORE = 2;

		/****************** STORAGE UNITS ************************************/

		/* LlStgsys error codes: */
		public const int LL_ERR_STG_NOSTORAGE = -1000;
		/// <summary>
		/// Storage errors run from -1000 to -1010 without gaps. This band stays apart from the
		/// general LL_ERR_ codes between -1 and -104 further down, so the size of a code shows
		/// which group it belongs to.
		/// </summary>
		public const int LL_ERR_STG_BADVERSION = -1001;
		public const int LL_ERR_STG_READ = -1002;
		public const int LL_ERR_STG_WRITE = -1003;
		public const int LL_ERR_STG_UNKNOWNSYSTEM = -1004;
		public const int LL_ERR_STG_BADHANDLE = -1005;
		public const int LL_ERR_STG_ENDOFLIST = -1006;
		public const int LL_ERR_STG_BADJOB = -1007;
		public const int LL_ERR_STG_ACCESSDENIED = -1008;
		public const int LL_ERR_STG_BADSTORAGE = -1009;
		public const int LL_ERR_STG_CANNOTGETMETAFILE = -1010;



		/// <summary>
		/// Storage-system option numbers come in three bands: 200–206 (no 202), 0–19 and 100–109.
		/// </summary>
		public const int LL_STGSYS_OPTION_HAS16BITPAGES = 200;
		public const int LL_STGSYS_OPTION_BOXTYPE = 201;
		public const int LL_STGSYS_OPTION_UNITS = 203;
		public const int LL_STGSYS_OPTION_PRINTERCOUNT = 204;
		public const int LL_STGSYS_OPTION_ISSTORAGE = 205;
		public const int LL_STGSYS_OPTION_EMFRESOLUTION = 206;

		/// <summary>
		/// In the 0–19 band, ISSUEINDEX (18) is listed before STARTNEWSHEET (17), and each number
		/// from 0 to 19 has exactly one constant.
		/// </summary>
		public const int LL_STGSYS_OPTION_PAGENUMBER = 0;
		public const int LL_STGSYS_OPTION_COPIES = 1;
		public const int LL_STGSYS_OPTION_PRN_ORIENTATION = 2;
		public const int LL_STGSYS_OPTION_PHYSPAGE = 3;
		/// <summary>
		/// X and Y items come in adjacent pairs, even for X and odd for Y (4/5, 6/7, 8/9, 10/11,
		/// 14/15), so each Y number is its X number plus one.
		/// </summary>
		public const int LL_STGSYS_OPTION_PRN_PIXELSOFFSET_X = 4;
		public const int LL_STGSYS_OPTION_PRN_PIXELSOFFSET_Y = 5;
		public const int LL_STGSYS_OPTION_PRN_PIXELS_X = 6;
		public const int LL_STGSYS_OPTION_PRN_PIXELS_Y = 7;
		public const int LL_STGSYS_OPTION_PRN_PIXELSPHYSICAL_X = 8;
		public const int LL_STGSYS_OPTION_PRN_PIXELSPHYSICAL_Y = 9;
		public const int LL_STGSYS_OPTION_PRN_PIXELSPERINCH_X = 10;
		public const int LL_STGSYS_OPTION_PRN_PIXELSPERINCH_Y = 11;
		public const int LL_STGSYS_OPTION_PRN_INDEX = 12;
		public const int LL_STGSYS_OPTION_PRN_PAPERTYPE = 13;
		public const int LL_STGSYS_OPTION_PRN_PAPERSIZE_X = 14;
		public const int LL_STGSYS_OPTION_PRN_PAPERSIZE_Y = 15;
		public const int LL_STGSYS_OPTION_PRN_FORCE_PAPERSIZE = 16;
		public const int LL_STGSYS_OPTION_ISSUEINDEX = 18;
		public const int LL_STGSYS_OPTION_STARTNEWSHEET = 17;
		public const int LL_STGSYS_OPTION_STARTNEWJOB = 19;

		/// <summary>
		/// String items 100 to 109 are consecutive, from PROJECTNAME to CREATIONUSER.
		/// </summary>
		public const int LL_STGSYS_OPTION_PROJECTNAME = 100;
		public const int LL_STGSYS_OPTION_JOBNAME = 101;
		public const int LL_STGSYS_OPTION_PRTNAME = 102;
		public const int LL_STGSYS_OPTION_PRTDEVICE = 103;
		public const int LL_STGSYS_OPTION_PRTPORT = 104;
		public const int LL_STGSYS_OPTION_USER = 105;
		public const int LL_STGSYS_OPTION_CREATION = 106;
		public const int LL_STGSYS_OPTION_CREATIONAPP = 107;
		public const int LL_STGSYS_OPTION_CREATIONDLL = 108;
		public const int LL_STGSYS_OPTION_CREATIONUSER = 109;

		public const int LL_STGSYSPRINTFLAG_FIT = 0x0001;	/* Resize to fit printer page */
		public const int LL_STGSYSPRINTFLAG_STACKEDCOPIES = 0x0002;	/* Stacked copies                       */
		public const int LL_STGSYSPRINTFLAG_TRYPRINTERCOPIES = 0x0004;	/* Let driver print copies      */
		/// <summary>
		/// METER (0x10) and ABORTABLEMETER (0x20) fall inside LL_STGSYSPRINTFLAG_METERMASK (0x70),
		/// which also covers 0x40, a bit with no constant. FIT, STACKEDCOPIES and TRYPRINTERCOPIES
		/// (0x01–0x04) lie outside the mask, so flags &amp; 0x70 isolates the meter choice. For
		/// example, 0x23 &amp; 0x70 is 0x20.
		/// </summary>
		public const int LL_STGSYSPRINTFLAG_METER = 0x0010;
		public const int LL_STGSYSPRINTFLAG_ABORTABLEMETER = 0x0020;
		public const int LL_STGSYSPRINTFLAG_METERMASK = 0x0070;
		/// <summary>
		/// This flag uses the LS_ prefix, and its 0x0080 is the next bit above
		/// LL_STGSYSPRINTFLAG_METERMASK.
		/// </summary>
		public const int LS_PRINTFLAG_USEDEFPRINTERIFNULL = 0x0080;	/* Use default printer if none is set (added for 7.1)    */


		/*********************
		error codes
		*********************/
		public const int LL_ERR_BAD_JOBHANDLE = -1;
		/// <summary>
		/// General errors are negative. The value -3 is shared by LL_ERR_BAD_OBJECTTYPE and
		/// LL_ERR_BAD_PROJECTTYPE, so a received -3 cannot say which was meant. The values -8, -9
		/// and -13 have no constant.
		/// </summary>
		public const int LL_ERR_TASK_ACTIVE = -2;
		public const int LL_ERR_BAD_OBJECTTYPE = -3;
		public const int LL_ERR_BAD_PROJECTTYPE = -3;
		public const int LL_ERR_PRINTING_JOB = -4;
		public const int LL_ERR_NO_BOX = -5;
		public const int LL_ERR_ALREADY_PRINTING = -6;
		public const int LL_ERR_NOT_YET_PRINTING = -7;
		public const int LL_ERR_NO_PROJECT = -10;
		public const int LL_ERR_NO_PRINTER = -11;
		public const int LL_ERR_PRINTING = -12;
		public const int LL_ERR_NEEDS_VB = -14;
		public const int LL_ERR_BAD_PRINTER = -15;
		public const int LL_ERR_NO_PREVIEWMODE = -16;
		public const int LL_ERR_NO_PREVIEWFILES = -17;
		public const int LL_ERR_PARAMETER = -18;
		public const int LL_ERR_BAD_EXPRESSION = -19;
		public const int LL_ERR_BAD_EXPRMODE = -20;
		public const int LL_ERR_NO_TABLE = -21;
		public const int LL_ERR_CFGNOTFOUND = -22;
		public const int LL_ERR_EXPRESSION = -23;
		public const int LL_ERR_CFGBADFILE = -24;
		public const int LL_ERR_BADOBJNAME = -25;
		public const int LL_ERR_NOOBJECT = -26;
		public const int LL_ERR_UNKNOWNOBJECT = -27;
		public const int LL_ERR_NO_TABLEOBJECT = -28;
		public const int LL_ERR_NO_OBJECT = -29;
		public const int LL_ERR_NO_TEXTOBJECT = -30;
		public const int LL_ERR_UNKNOWN = -31;
		public const int LL_ERR_BAD_MODE = -32;
		public const int LL_ERR_CFGBADMODE = -33;
		public const int LL_ERR_ONLYWITHONETABLE = -34;
		public const int LL_ERR_UNKNOWNVARIABLE = -35;
		public const int LL_ERR_UNKNOWNFIELD = -36;
		public const int LL_ERR_UNKNOWNSORTORDER = -37;
		public const int LL_ERR_NOPRINTERCFG = -38;
		public const int LL_ERR_SAVEPRINTERCFG = -39;
		public const int LL_ERR_RESERVED = -40;
		public const int LL_ERR_NOVALIDPAGES = -41;
		public const int LL_ERR_NOTINHOSTPRINTERMODE = -42;
		public const int LL_ERR_NOTFINISHED = -43;
		public const int LL_ERR_BUFFERTOOSMALL = -44;
		public const int LL_ERR_BADCODEPAGE = -45;
		public const int LL_ERR_CANNOTCREATETEMPFILE = -46;
		public const int LL_ERR_NODESTINATION = -47;
		public const int LL_ERR_NOCHART = -48;

		/// <summary>
		/// After -48 the codes skip to -56, and -49 to -55 and -61 to -64 have no constant here.
		/// </summary>
		public const int LL_ERR_UNKNOWNPROPERTY = -56;
		public const int LL_ERR_INVALIDOPERATION = -57;
		public const int LL_ERR_PROPERTY_ALREADY_DEFINED = -58;
		public const int LL_ERR_CFGFOUND = -59;
		public const int LL_ERR_SAVECFG = -60;

		public const int LL_ERR_ACCESS_DENIED = -65;

		/// <summary>
		/// The code -99 stands apart from the other function errors, which end at -65.
		/// </summary>
		public const int LL_ERR_USER_ABORTED = -99;



		/************************************************
		Sonstige Fehlercodes (keine Funktionsrückgabe)
		************************************************/
		public const int LL_ERR_BAD_DLLS = -100;
		/// <summary>
		/// Codes -100 to -104 are consecutive and lie between -99 and the storage band at -1000.
		/// </summary>
		public const int LL_ERR_NO_LANG_DLL = -101;
		public const int LL_ERR_NO_MEMORY = -102;
		public const int LL_ERR_WIN32ONLY = -103;
		public const int LL_ERR_EXCEPTION = -104;



		/***********************************************
		LlGetLastError Warning codes
		***********************************************/
		public const int LL_WRN_REPEAT_DATA = -998;
		/// <summary>
		/// The warnings -998 and -996 fall in the gap between the -104 errors and the -1000 storage
		/// band, and -997 has no constant.
		/// </summary>
		public const int LL_WRN_TABLECHANGE = -996;


		/***************************************
		Sonderzeichen für Parameter
		***************************************/
		public const int LL_CHAR_TEXTQUOTE = 1;
		/// <summary>
		/// PHANTOMSPACE and LOCK are above 255, so they do not fit an 8-bit character. NEWLINE,
		/// EXPRSEP and TAB are single-byte codes above 127, and TEXTQUOTE is 1.
		/// </summary>
		public const int LL_CHAR_PHANTOMSPACE = 8203;
		public const int LL_CHAR_LOCK = 8288;
		public const int LL_CHAR_NEWLINE = 182;
		public const int LL_CHAR_EXPRSEP = 164;
		public const int LL_CHAR_TAB = 247;
		/// <summary>
		/// The EAN128 and CODE93 special characters share the codes 251 to 255, so a character's
		/// meaning depends on the barcode type it is used with.
		/// </summary>
		public const int LL_CHAR_EAN128NUL = 255;
		public const int LL_CHAR_EAN128FNC1 = 254;
		public const int LL_CHAR_EAN128FNC2 = 253;
		public const int LL_CHAR_EAN128FNC3 = 252;
		public const int LL_CHAR_EAN128FNC4 = 251;
		public const int LL_CHAR_CODE93NUL = 255;
		public const int LL_CHAR_CODE93EXDOLLAR = 254;
		public const int LL_CHAR_CODE93EXPERC = 253;
		public const int LL_CHAR_CODE93EXSLASH = 252;
		public const int LL_CHAR_CODE93EXPLUS = 251;




		/********************
		LL_CMND_DLGEXPR_VARBTN flags
		********************/
		public const int LL_DLGEXPR_VAREXTBTN_ENABLE = 0x00000001;
		/// <summary>
		/// ENABLE (0x1) and DomODAL (0x2) are separate bits, so both together give 3.
		/// </summary>
		public const int LL_DLGEXPR_VAREXTBTN_DomODAL = 0x00000002;


		/*============= LL_LLX_EXTENSIONTYPE constants ===================*/
		public const int LL_LLX_EXTENSIONTYPE_EXPORT     =  1;
		/// <summary>
		/// Extension types 1 to 4 are ordinals, not bits.
		/// </summary>
		public const int LL_LLX_EXTENSIONTYPE_BARCODE    =  2;
		public const int LL_LLX_EXTENSIONTYPE_OBJECT     =  3;
		public const int LL_LLX_EXTENSIONTYPE_WIZARD     =  4;


		/*     LlDeclareChartRow flags       */
		public const int LL_DECLARECHARTROW_FOR_OBJECTS     = 1;
		/// <summary>
		/// The two row flags 1 and 2 are distinct bits, so both together give 3.
		/// </summary>
		public const int LL_DECLARECHARTROW_FOR_TABLEFIELDS = 2;

		/*     LlGetChartObjectCount flags       */
		public const int LL_GETCHARTOBJECTCOUNT_CHARTOBJECTS = 1;
		/// <summary>
		/// Count selectors run 1 to 3. The value 3 equals 1 | 2 numerically but names a different
		/// count, so these do not act as combinable flags.
		/// </summary>
		public const int LL_GETCHARTOBJECTCOUNT_CHARTOBJECTS_BEFORE_TABLE = 2;
		public const int LL_GETCHARTOBJECTCOUNT_CHARTCOLUMNS = 3;


		/****************************************************************
		Rückgabewert-Formate für LlRtfGetText (.. nrType)
		****************************************************************/
		public const int LL_RTFTEXTMODE_RTF = 0;
		/// <summary>
		/// Each of the RTF text modes 0 to 3 chooses one format for the returned text.
		/// </summary>
		public const int LL_RTFTEXTMODE_PLAIN = 1;
		public const int LL_RTFTEXTMODE_EVALUATED = 2;
		public const int LL_RTFTEXTMODE_RAW = 3;

		/***************************
		LL_OPTION_UISTYLE
		***************************/
		public const int LL_OPTION_UISTYLE = 99;
		/// <summary>
		/// UISTYLE is option number 99, and its settings 0 to 2 follow it as separate values.
		/// </summary>
		public const int LL_OPTION_UISTYLE_STANDARD = 0;
		public const int LL_OPTION_UISTYLE_OFFICEXP = 1;
		public const int LL_OPTION_UISTYLE_OFFICE2003 = 2;

		public const int LL_OPTION_NOFILEVERSIONUPGRADEWARNING = 100;

		/// <summary>
		/// These option numbers (100, 102, 106, 109, 223, 280, 287, 292, 299) fill gaps left by the
		/// earlier LL_OPTION_ block, and none repeats a number used there.
		/// </summary>
		public const int LL_OPTION_NOPRINTJOBSUPERVISION = 106;
		public const int LL_OPTION_PROHIBIT_USERINTERACTION = 109;

		public const int LL_OPTION_ESC_CLOSES_PREVIEW = 102;
		public const int LL_OPTION_SUPPRESS_LOADERRORMESSAGES = 223;
		public const int LL_OPTION_COUNTALLPRINTEDDATA_LASTPRINT = 280;

		public const int LL_OPTION_AUTORECOVERY_SAVEOPTIONS = 287;
		/// <summary>
		/// The autorecovery save options are bits 0x1 and 0x2, which go with
		/// LL_OPTION_AUTORECOVERY_SAVEOPTIONS (287).
		/// </summary>
		public const int LL_AUTORECOVERY_SAVEOPTIONS_NEWFILE = 0x0001;
		public const int LL_AUTORECOVERY_SAVEOPTIONS_OVERWRITE = 0x0002;

		public const int LL_OPTION_FORCE_UNIQUE_PARAMETERUISTRING = 292;

		public const int LL_OPTION_ILLREPOSITORY                              = 299;


		/// <summary>
		/// WM_EXITSIZEMOVE and WM_USER hold the standard Windows message numbers 0x0232 and 0x0400.
		/// WM_USER starts the range a window class may use for its own messages, and the
		/// viewer-control messages below are built on it.
		/// </summary>
		public const int WM_EXITSIZEMOVE = 0x0232;
		public const int WM_USER = 0x0400;

		/// <summary>
		/// SET_NTFYCALLBACK is WM_USER + 43 = 1067. The NTFY_ and QUEST_ values after it are small
		/// codes without the WM_USER offset, so they never equal a viewer-control message number.
		/// </summary>
		public const int LS_VIEWERCONTROL_SET_NTFYCALLBACK = WM_USER + 43;
		public const int LS_VIEWERCONTROL_NTFY_TOOLBARUPDATE = 6;
		public const int LS_VIEWERCONTROL_NTFY_PAGELOADED = 1;
		public const int LS_VIEWERCONTROL_NTFY_ZOOMCHANGED = 34;
		public const int LS_VIEWERCONTROL_NTFY_BTNPRESSED = 8;
		public const int LS_VIEWERCONTROL_QUEST_BTNSTATE = 9;
		public const int LS_VIEWERCONTROL_NTFY_DOWNLOADFINISHED = 12;
		public const int LS_VIEWERCONTROL_NTFY_ACTION_RESULT = 35;


		/// <summary>
		/// Each viewer-control message is WM_USER plus an offset; for example,
		/// LS_VIEWERCONTROL_SET_PAGE = 1024 + 20 = 1044. The offsets used run from 1 to 55 with
		/// gaps, and none is used twice, including 43 above.
		/// </summary>
		public const int LS_VIEWERCONTROL_CLEAR = WM_USER + 1;
		public const int LS_VIEWERCONTROL_QUERY_ENDSESSION = WM_USER + 8;
		public const int LS_VIEWERCONTROL_SET_FILENAME = WM_USER + 5;
		public const int LS_VIEWERCONTROL_SET_ZOOM_TWICE = WM_USER + 14;
		public const int LS_VIEWERCONTROL_POP_ZOOM = WM_USER + 12;
		public const int LS_VIEWERCONTROL_SET_OPTION = WM_USER + 6;
		public const int LS_VIEWERCONTROL_GET_OPTION = WM_USER + 7;
		public const int LS_VIEWERCONTROL_GET_ZOOM = WM_USER + 9;
		public const int LS_VIEWERCONTROL_SET_ZOOM = WM_USER + 10;
		public const int LS_VIEWERCONTROL_RESET_ZOOM = WM_USER + 13;
		public const int LS_VIEWERCONTROL_PRINT_CURRENT = WM_USER + 31;
		public const int LS_VIEWERCONTROL_PRINT_ALL = WM_USER + 32;
		public const int LS_VIEWERCONTROL_SET_PAGE = WM_USER + 20;
		public const int LS_VIEWERCONTROL_GET_PAGE = WM_USER + 21;
		public const int LS_VIEWERCONTROL_GET_PAGECOUNT = WM_USER + 22;
		public const int LS_VIEWERCONTROL_UPDATE_TOOLBAR = WM_USER + 35;
		public const int LS_VIEWERCONTROL_SAVE_TO_FILE = WM_USER + 37;
		public const int LS_VIEWERCONTROL_SEND_AS_MAIL = WM_USER + 39;
		public const int LS_VIEWERCONTROL_SET_OPTIONSTR = WM_USER + 40;
		public const int LS_VIEWERCONTROL_GET_OPTIONSTR = WM_USER + 41;
		public const int LS_VIEWERCONTROL_GET_OPTIONSTRLEN = WM_USER + 42;
		public const int LS_VIEWERCONTROL_GET_TOOLBARBUTTONSTATE = WM_USER + 45;
		public const int LS_VIEWERCONTROL_SET_THEATERMODE = WM_USER + 49;
		public const int LS_VIEWERCONTROL_GET_FILENAME = WM_USER + 55;
		public const int LS_VIEWERCONTROL_SELECT_THEATERXFORM = WM_USER + 52;

		/// <summary>
		/// LS_OPTION_ numbers (2 to 27) form a numbering separate from LL_OPTION_, so
		/// LS_OPTION_LANGUAGE (12) has nothing to do with LL_OPTION_LANGUAGE (52).
		/// </summary>
		public const int LS_OPTION_SAVEASFILEPATH = 8;
		public const int LS_OPTION_TOOLBAR = 2;
		public const int LS_OPTION_NAVIGATIONBAR = 20;
		public const int LS_OPTION_BGCOLOR = 10;
		public const int LS_OPTION_LANGUAGE = 12;
		public const int LS_OPTION_SHOW_UNPRINTABLE_AREA = 18;
		public const int LS_OPTION_ALLOW_RBUTTONUSAGE = 27;

		/// <summary>
		/// Preview menu ids run from 100 to 126, with SEARCH_OPTIONS (122) listed before
		/// SEARCH_TEXT (121). The ids 106, 107, 109–111, 120 and 123 have no constant.
		/// </summary>
		public const int IDM_PRV_ZOOMMUL2 = 100;
		public const int IDM_PRV_ZOOMPREV = 101;
		public const int IDM_PRV_FIRST = 102;
		public const int IDM_PRV_LAST = 103;
		public const int IDM_PRV_PREVIOUS = 104;
		public const int IDM_PRV_NEXT = 105;
		public const int IDM_PRV_DEFAULT = 108;
		public const int IDM_PRV_PRINTONE = 112;
		public const int IDM_PRV_PRINTALL = 113;
		public const int IDM_PRV_FILEEXIT = 114;
		public const int IDM_PRV_SENDTO = 115;
		public const int IDM_PRV_SAVEAS = 116;
		public const int IDM_PRV_FAX = 117;
		public const int IDM_PRV_SEARCH = 118;
		public const int IDM_PRV_SEARCH_NEXT = 119;
		public const int IDM_PRV_SEARCH_OPTIONS = 122;
		public const int IDM_PRV_SEARCH_TEXT = 121;
		public const int IDM_PRV_SETPAGENUMBER = 124;
		public const int IDM_PRV_SETZOOM = 125;
		public const int IDM_PRV_PRESENTATIONMODE = 126;

		/// <summary>
		/// Each flag pair uses 0 for one side and a single bit for the other: PRIVATE 0x40000000,
		/// VALUE 0x20000000 and LOCAL 0x10000000, plus SAVEDEFAULT at 0x10000. A private, local
		/// value parameter is 0x70000000 = 1879048192. PUBLIC, FORMULA and GLOBAL are 0, so they
		/// show only as the matching bit being clear, never through AND with them.
		/// </summary>
		public const int LL_PARAMETERFLAG_PUBLIC =		0x0000;
		public const int LL_PARAMETERFLAG_SAVEDEFAULT =	0x010000;
		public const int LL_PARAMETERFLAG_PRIVATE =		0x40000000;

		public const int LL_PARAMETERFLAG_FORMULA =		0x00000000;
		public const int LL_PARAMETERFLAG_VALUE =		0x20000000;

		public const int LL_PARAMETERFLAG_GLOBAL =		0x00000000;
		public const int LL_PARAMETERFLAG_LOCAL =		0x10000000;

		/// <summary>
		/// Parameter types 0 to 2 stay below all the flag bits above, so type and flags do not
		/// overlap. For example, LL_PARAMETERTYPE_MAIL | LL_PARAMETERFLAG_LOCAL is 0x10000002.
		/// </summary>
		public const int LL_PARAMETERTYPE_USER =		0x00;
		public const int LL_PARAMETERTYPE_FAX =			0x01;
		public const int LL_PARAMETERTYPE_MAIL =		0x02;

		/// <summary>
		/// This single bit, 0x08000000, is the same number as LL_NUMERIC, so its meaning comes only
		/// from the call it is passed to.
		/// </summary>
		public const int LL_PRJOPEN_EM_IGNORE_FORMULAERRORS =		0x08000000;

        // for legacy reasons
        public const string NullValue = "(NULL)";


        // private, but needed for migration here
        public const string PreviewControlForDesignerPreview = "LLDesignerPreview";
    }
}
