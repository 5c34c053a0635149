/*
 * Turns negative native return codes into typed exceptions and defines the exception types those
 * codes map to. CheckReturn passes non-negative values straight back. For a negative value it
 * looks up the error text, then throws the subclass matched to that code, falls back to
 * LL_General_Exception for codes no case lists, and returns two specific negative codes unchanged.
 * Every exception type declared here derives from ListLabelException, so one catch of that base
 * covers them all. Each one supplies the four usual constructors, including the protected
 * serialization constructor that the [Serializable] pattern relies on.
 */
using System;
using System.Runtime.Serialization;
using System.Security.Permissions;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Static holder for CheckReturn; despite its name it does not derive from Exception, so it can
    /// never be thrown or caught.
    /// </summary>
    internal class LLException
    {
        /// <summary>
        /// The private constructor blocks instantiation from outside, so the class is used only
        /// through its static method.
        /// </summary>
        private LLException() { }
        /// <summary>
        /// Validates a native return value so a native call can be wrapped directly and its result
        /// used, for example 0 or 12 come back unchanged, -998 and -996 also come back unchanged,
        /// and every other negative value ends in a throw.
        /// </summary>
        public static int CheckReturn(int returnValue)
        {
            // Zero counts as success here; only values below zero go through the text lookup and
            // the switch.
            if (returnValue < 0)
            {
                string msg;
                // The text is fetched before the switch, so an LlCore is created and disposed for
                // every negative value, including the two codes that are later let through; msg
                // may come back empty, which the default branch checks.
                using (new LlCore()) { msg = LlCore.LlGetErrortext(returnValue); } // Sets Locale temporarily

                // Case labels must be distinct constants, so the LlError members cast to int and
                // the literal numbers below can never overlap; adding a literal that equals an
                // existing LlError value stops compilation.
                switch (returnValue)
                {
                    case (int)LlError.LL_ERR_BAD_JOB_HANDLE: throw new LL_Bad_JobHandle_Exception(msg);
                    case (int)LlError.LL_ERR_TASK_ACTIVE: throw new LL_Task_Active_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_OBJECTTYPE: throw new LL_Bad_Objecttype_Exception(msg);
                    case (int)LlError.LL_ERR_PRINTING_JOB: throw new LL_Printing_Job_Exception(msg);
                    case (int)LlError.LL_ERR_NO_BOX: throw new LL_No_Box_Exception(msg);
                    case (int)LlError.LL_ERR_ALREADY_PRINTING: throw new LL_Already_Printing_Exception(msg);
                    case (int)LlError.LL_ERR_NOT_YET_PRINTING: throw new LL_Not_Yet_Printing_Exception(msg);
                    case (int)LlError.LL_ERR_NO_PROJECT: throw new LL_No_Project_Exception(msg);
                    case (int)LlError.LL_ERR_NO_PRINTER: throw new LL_No_Printer_Exception(msg);
                    case (int)LlError.LL_ERR_PRINTING: throw new LL_Printing_Exception(msg);
                    case (int)LlError.LL_ERR_EXPORTING: throw new LL_Exporting_Exception(msg);
                    case (int)LlError.LL_ERR_NEEDS_VB: throw new LL_Needs_VB_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_PRINTER: throw new LL_Bad_Printer_Exception(msg);
                    case (int)LlError.LL_ERR_NO_PREVIEW_MODE: throw new LL_No_PreviewMode_Exception(msg);
                    case (int)LlError.LL_ERR_NO_PREVIEW_FILES: throw new LL_No_PreviewFiles_Exception(msg);
                    case (int)LlError.LL_ERR_PARAMETER: throw new LL_Parameter_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_EXPRESSION: throw new LL_Bad_Expression_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_EXPRMODE: throw new LL_Bad_ExprMode_Exception(msg);
                    case (int)LlError.LL_ERR_CFGNOTFOUND: throw new LL_CfgNotFound_Exception(msg);
                    case (int)LlError.LL_ERR_EXPRESSION: throw new LL_Expression_Exception(msg);
                    case (int)LlError.LL_ERR_CFG_BAD_FILE: throw new LL_CfgBadFile_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_JOBNAME: throw new LL_BadJobName_Exception(msg);
                    case (int)LlError.LL_ERR_UNKNOWN_OBJECT: throw new LL_UnknownObject_Exception(msg);
                    case (int)LlError.LL_ERR_NO_TABLEOBJECT: throw new LL_No_TableObject_Exception(msg);
                    case (int)LlError.LL_ERR_NO_OBJECT: throw new LL_No_Object_Exception(msg);
                    case (int)LlError.LL_ERR_NO_TEXTOBJECT: throw new LL_No_TextObject_Exception(msg);
                    case (int)LlError.LL_ERR_UNKNOWN: throw new LL_Unknown_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_MODE: throw new LL_Bad_Mode_Exception(msg);
                    case (int)LlError.LL_ERR_CFG_BAD_MODE: throw new LL_CfgBadMode_Exception(msg);
                    case (int)LlError.LL_ERR_ONLY_WITH_ONE_TABLE: throw new LL_OnlyWithOneTable_Exception(msg);
                    case (int)LlError.LL_ERR_UNKNOWN_VARIABLE: throw new LL_UnknownVariable_Exception(msg);
                    case (int)LlError.LL_ERR_UNKNOWN_FIELD: throw new LL_UnknownField_Exception(msg);
                    case (int)LlError.LL_ERR_UNKNOWN_SORT_ORDER: throw new LL_UnknownSortOrder_Exception(msg);
                    case (int)LlError.LL_ERR_NO_PRINTERCFG: throw new LL_NoPrinterCfg_Exception(msg);
                    case (int)LlError.LL_ERR_SAVEPRINTERCFG: throw new LL_SavePrinterCfg_Exception(msg);
                    case (int)LlError.LL_ERR_RESERVED: throw new LL_Reserved_Exception(msg);
                    case (int)LlError.LL_ERR_NO_VALID_PAGES: throw new LL_NoValidPages_Exception(msg);
                    case (int)LlError.LL_ERR_NOT_IN_HOST_PRINTER_MODE: throw new LL_NotInHostPrinterMode_Exception(msg);
                    case (int)LlError.LL_ERR_NOT_FINISHED: throw new LL_NotFinished_Exception(msg);
                    case (int)LlError.LL_ERR_BUFFER_TOO_SMALL: throw new LL_BufferTooSmall_Exception(msg);
                    case (int)LlError.LL_ERR_BAD_CODEPAGE: throw new LL_BadCodePage_Exception(msg);
                    // From here on the codes are written as literal numbers rather than LlError
                    // members; each still maps one-to-one to its exception type and carries the
                    // text fetched above.
                    case -46: throw new LL_CannotCreateTempFile_Exception(msg);
                    case -47: throw new LL_NoDestination_Exception(msg);
                    case -48: throw new LL_NoChart_Exception(msg);
                    case -49: throw new LL_TooManyConcurrentPrintJobs_Exception(msg);
                    case -51: throw new LL_NoWebServerLicense_Exception(msg);
                    case -53: throw new LL_DrawingNotFound_Exception(msg);
                    case -55: throw new LL_BadDatabaseStructure_Exception(msg);
                    case -56: throw new LL_UnknownProperty_Exception(msg);
                    case -57: throw new LL_InvalidOperation_Exception(msg);
                    case -59: throw new LL_FileExists_Exception(msg);
                    case -60: throw new LL_SaveCfg_Exception(msg);
                    // This code maps to ListLabelAccessDeniedException, whose name does not follow
                    // the LL_ prefix of its neighbours; catch it under that name.
                    case -65: throw new ListLabelAccessDeniedException(msg);
                    case -99: throw new LL_User_Aborted_Exception(msg);
                    case -100: throw new LL_Bad_DLLs_Exception(msg);
                    case -101: throw new LL_No_Lang_DLL_Exception(msg);
                    case -102: throw new LL_No_Memory_Exception(msg);
                    case -104: throw new LL_Exception_Exception(msg);
                    case -105: throw new LL_LicenseViolation_Exception(msg);
                    // Codes -1000 through -1010 map to the LLSTG_ exception types, one type per
                    // code.
                    case -1000: throw new LLSTG_NoStorage_Exception(msg);
                    case -1001: throw new LLSTG_BadVersion_Exception(msg);
                    case -1002: throw new LLSTG_Read_Exception(msg);
                    case -1003: throw new LLSTG_Write_Exception(msg);
                    case -1004: throw new LLSTG_UnknownSystem_Exception(msg);
                    case -1005: throw new LLSTG_BadHandle_Exception(msg);
                    case -1006: throw new LLSTG_EndOfList_Exception(msg);
                    case -1007: throw new LLSTG_BadJob_Exception(msg);
                    case -1008: throw new LLSTG_AccessDenied_Exception(msg);
                    case -1009: throw new LLSTG_BadStorage_Exception(msg);
                    case -1010: throw new LLSTG_CannotGetMetaFile_Exception(msg);

                    // These two negative codes leave the switch without throwing, so CheckReturn
                    // returns them to the caller as they are and callers must test for them
                    // themselves.
                    case -998:
                    case -996:
                        break;
                    // Any negative code that no case lists throws LL_General_Exception: with the
                    // fetched text when it is non-empty, otherwise through the overload that takes
                    // the raw integer code.
                    default: if (!string.IsNullOrEmpty(msg)) { throw new LL_General_Exception(msg); } else { throw new LL_General_Exception(returnValue); }
                }
            }
            // Reached for values of zero or above and for the two let-through codes; the value is
            // returned unchanged.
            return returnValue;
        }
    }

    /// <summary>
    /// Base of every exception type declared in this file, so catching ListLabelException covers
    /// each of them.
    /// </summary>
    [Serializable()]
    public class ListLabelException : System.Exception
    {
        public ListLabelException() { }
        public ListLabelException(string message) : base(message) { }
        public ListLabelException(string message, Exception innerException) : base(message, innerException) { }
        /// <summary>
        /// Deserialization constructor; every subclass chains its own protected constructor here so
        /// the base can restore the state it wrote.
        /// </summary>
        protected ListLabelException(SerializationInfo info, StreamingContext context) : base(info, context) { }

        /// <summary>
        /// Serializing requires the caller to hold serialization-formatter permission; the override
        /// adds an ErrorMessage entry, an optional StackTrace entry, and then the base fields.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, SerializationFormatter = true)]
        public override void GetObjectData(SerializationInfo info, StreamingContext context)
        {
            info.AddValue("ErrorMessage", Message);
            // StackTrace is null until the exception has been thrown, so an instance serialized
            // before any throw gets no StackTrace entry.
            if (StackTrace != null)
            { info.AddValue("StackTrace", StackTrace.ToString()); }
            base.GetObjectData(info, context);
        }
    }
    /// <summary>
    /// CheckReturn has no case for this type, so it only appears where code constructs it directly;
    /// it shares the base and the four constructors of its siblings.
    /// </summary>
    [Serializable] public class NoParentComponentException : ListLabelException { public NoParentComponentException() { } public NoParentComponentException(string message) : base(message) { } public NoParentComponentException(string message, Exception innerException) : base(message, innerException) { } protected NoParentComponentException(SerializationInfo info, StreamingContext context) : base(info, context) { } }

    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_BAD_JOB_HANDLE, with the error text looked up for
    /// that code as the message.
    /// </summary>
    [Serializable] public class LL_Bad_JobHandle_Exception : ListLabelException { public LL_Bad_JobHandle_Exception() { } public LL_Bad_JobHandle_Exception(string message) : base(message) { } public LL_Bad_JobHandle_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Bad_JobHandle_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_TASK_ACTIVE; the message is the text fetched for
    /// that code.
    /// </summary>
    [Serializable] public class LL_Task_Active_Exception : ListLabelException { public LL_Task_Active_Exception() { } public LL_Task_Active_Exception(string message) : base(message) { } public LL_Task_Active_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Task_Active_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_BAD_OBJECTTYPE, carrying the looked-up error text.
    /// </summary>
    [Serializable] public class LL_Bad_Objecttype_Exception : ListLabelException { public LL_Bad_Objecttype_Exception() { } public LL_Bad_Objecttype_Exception(string message) : base(message) { } public LL_Bad_Objecttype_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Bad_Objecttype_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn maps LlError.LL_ERR_PRINTING_JOB to this type; the message comes from the native
    /// error text.
    /// </summary>
    [Serializable] public class LL_Printing_Job_Exception : ListLabelException { public LL_Printing_Job_Exception() { } public LL_Printing_Job_Exception(string message) : base(message) { } public LL_Printing_Job_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Printing_Job_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NO_BOX, with that code's error text as message.
    /// </summary>
    [Serializable] public class LL_No_Box_Exception : ListLabelException { public LL_No_Box_Exception() { } public LL_No_Box_Exception(string message) : base(message) { } public LL_No_Box_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_Box_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn when the return value equals LlError.LL_ERR_ALREADY_PRINTING.
    /// </summary>
    [Serializable] public class LL_Already_Printing_Exception : ListLabelException { public LL_Already_Printing_Exception() { } public LL_Already_Printing_Exception(string message) : base(message) { } public LL_Already_Printing_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Already_Printing_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn when the return value equals LlError.LL_ERR_NOT_YET_PRINTING; message
    /// is the fetched text.
    /// </summary>
    [Serializable] public class LL_Not_Yet_Printing_Exception : ListLabelException { public LL_Not_Yet_Printing_Exception() { } public LL_Not_Yet_Printing_Exception(string message) : base(message) { } public LL_Not_Yet_Printing_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Not_Yet_Printing_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_NO_PROJECT, passing the looked-up text as
    /// message.
    /// </summary>
    [Serializable] public class LL_No_Project_Exception : ListLabelException { public LL_No_Project_Exception() { } public LL_No_Project_Exception(string message) : base(message) { } public LL_No_Project_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_Project_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NO_PRINTER, with the fetched error text.
    /// </summary>
    [Serializable] public class LL_No_Printer_Exception : ListLabelException { public LL_No_Printer_Exception() { } public LL_No_Printer_Exception(string message) : base(message) { } public LL_No_Printer_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_Printer_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_PRINTING; distinct from LL_Printing_Job_Exception,
    /// which answers a different code.
    /// </summary>
    [Serializable] public class LL_Printing_Exception : ListLabelException { public LL_Printing_Exception() { } public LL_Printing_Exception(string message) : base(message) { } public LL_Printing_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Printing_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn maps LlError.LL_ERR_EXPORTING to this type, with the text fetched for that code.
    /// </summary>
    [Serializable] public class LL_Exporting_Exception : ListLabelException { public LL_Exporting_Exception() { } public LL_Exporting_Exception(string message) : base(message) { } public LL_Exporting_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Exporting_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NEEDS_VB, carrying the looked-up error text.
    /// </summary>
    [Serializable] public class LL_Needs_VB_Exception : ListLabelException { public LL_Needs_VB_Exception() { } public LL_Needs_VB_Exception(string message) : base(message) { } public LL_Needs_VB_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Needs_VB_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_BAD_PRINTER; a separate type from
    /// LL_No_Printer_Exception, so catch both if both matter.
    /// </summary>
    [Serializable] public class LL_Bad_Printer_Exception : ListLabelException { public LL_Bad_Printer_Exception() { } public LL_Bad_Printer_Exception(string message) : base(message) { } public LL_Bad_Printer_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Bad_Printer_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NO_PREVIEW_MODE, with the fetched text as message.
    /// </summary>
    [Serializable] public class LL_No_PreviewMode_Exception : ListLabelException { public LL_No_PreviewMode_Exception() { } public LL_No_PreviewMode_Exception(string message) : base(message) { } public LL_No_PreviewMode_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_PreviewMode_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_NO_PREVIEW_FILES, carrying that code's error
    /// text.
    /// </summary>
    [Serializable] public class LL_No_PreviewFiles_Exception : ListLabelException { public LL_No_PreviewFiles_Exception() { } public LL_No_PreviewFiles_Exception(string message) : base(message) { } public LL_No_PreviewFiles_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_PreviewFiles_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_PARAMETER; the message is the text looked up for
    /// the code.
    /// </summary>
    [Serializable] public class LL_Parameter_Exception : ListLabelException { public LL_Parameter_Exception() { } public LL_Parameter_Exception(string message) : base(message) { } public LL_Parameter_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Parameter_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_BAD_EXPRESSION; LL_Expression_Exception covers a
    /// different code.
    /// </summary>
    [Serializable] public class LL_Bad_Expression_Exception : ListLabelException { public LL_Bad_Expression_Exception() { } public LL_Bad_Expression_Exception(string message) : base(message) { } public LL_Bad_Expression_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Bad_Expression_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn maps LlError.LL_ERR_BAD_EXPRMODE to this type, with the fetched error text.
    /// </summary>
    [Serializable] public class LL_Bad_ExprMode_Exception : ListLabelException { public LL_Bad_ExprMode_Exception() { } public LL_Bad_ExprMode_Exception(string message) : base(message) { } public LL_Bad_ExprMode_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Bad_ExprMode_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_CFGNOTFOUND, carrying the looked-up text.
    /// </summary>
    [Serializable] public class LL_CfgNotFound_Exception : ListLabelException { public LL_CfgNotFound_Exception() { } public LL_CfgNotFound_Exception(string message) : base(message) { } public LL_CfgNotFound_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_CfgNotFound_Exception(SerializationInfo info, StreamingContext context) : base(info,context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_EXPRESSION, separate from the LL_ERR_BAD_EXPRESSION
    /// type above.
    /// </summary>
    [Serializable] public class LL_Expression_Exception : ListLabelException { public LL_Expression_Exception() { } public LL_Expression_Exception(string message) : base(message) { } public LL_Expression_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Expression_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_CFG_BAD_FILE, with that code's error text.
    /// </summary>
    [Serializable] public class LL_CfgBadFile_Exception : ListLabelException { public LL_CfgBadFile_Exception() { } public LL_CfgBadFile_Exception(string message) : base(message) { } public LL_CfgBadFile_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_CfgBadFile_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_BAD_JOBNAME; the message is the fetched text.
    /// </summary>
    [Serializable] public class LL_BadJobName_Exception : ListLabelException { public LL_BadJobName_Exception() { } public LL_BadJobName_Exception(string message) : base(message) { } public LL_BadJobName_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_BadJobName_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_UNKNOWN_OBJECT, carrying the looked-up error text.
    /// </summary>
    [Serializable] public class LL_UnknownObject_Exception : ListLabelException { public LL_UnknownObject_Exception() { } public LL_UnknownObject_Exception(string message) : base(message) { } public LL_UnknownObject_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_UnknownObject_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn maps LlError.LL_ERR_NO_TABLEOBJECT to this type, with the text fetched for that
    /// code.
    /// </summary>
    [Serializable] public class LL_No_TableObject_Exception : ListLabelException { public LL_No_TableObject_Exception() { } public LL_No_TableObject_Exception(string message) : base(message) { } public LL_No_TableObject_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_TableObject_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NO_OBJECT, with the fetched error text as message.
    /// </summary>
    [Serializable] public class LL_No_Object_Exception : ListLabelException { public LL_No_Object_Exception() { } public LL_No_Object_Exception(string message) : base(message) { } public LL_No_Object_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_Object_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NO_TEXTOBJECT; the message is the looked-up text.
    /// </summary>
    [Serializable] public class LL_No_TextObject_Exception : ListLabelException { public LL_No_TextObject_Exception() { } public LL_No_TextObject_Exception(string message) : base(message) { } public LL_No_TextObject_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_No_TextObject_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown only for the listed LlError.LL_ERR_UNKNOWN code; codes no case lists raise
    /// LL_General_Exception instead.
    /// </summary>
    [Serializable] public class LL_Unknown_Exception : ListLabelException { public LL_Unknown_Exception() { } public LL_Unknown_Exception(string message) : base(message) { } public LL_Unknown_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Unknown_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_BAD_MODE, carrying that code's error text.
    /// </summary>
    [Serializable] public class LL_Bad_Mode_Exception : ListLabelException { public LL_Bad_Mode_Exception() { } public LL_Bad_Mode_Exception(string message) : base(message) { } public LL_Bad_Mode_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Bad_Mode_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_CFG_BAD_MODE, separate from LL_Bad_Mode_Exception.
    /// </summary>
    [Serializable] public class LL_CfgBadMode_Exception : ListLabelException { public LL_CfgBadMode_Exception() { } public LL_CfgBadMode_Exception(string message) : base(message) { } public LL_CfgBadMode_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_CfgBadMode_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_ONLY_WITH_ONE_TABLE, with the fetched error text.
    /// </summary>
    [Serializable] public class LL_OnlyWithOneTable_Exception : ListLabelException { public LL_OnlyWithOneTable_Exception() { } public LL_OnlyWithOneTable_Exception(string message) : base(message) { } public LL_OnlyWithOneTable_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_OnlyWithOneTable_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn maps LlError.LL_ERR_UNKNOWN_VARIABLE to this type; the message is the looked-up
    /// text.
    /// </summary>
    [Serializable] public class LL_UnknownVariable_Exception : ListLabelException { public LL_UnknownVariable_Exception() { } public LL_UnknownVariable_Exception(string message) : base(message) { } public LL_UnknownVariable_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_UnknownVariable_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_UNKNOWN_FIELD, carrying the text fetched for that
    /// code.
    /// </summary>
    [Serializable] public class LL_UnknownField_Exception : ListLabelException { public LL_UnknownField_Exception() { } public LL_UnknownField_Exception(string message) : base(message) { } public LL_UnknownField_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_UnknownField_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_UNKNOWN_SORT_ORDER, with that code's error text.
    /// </summary>
    [Serializable] public class LL_UnknownSortOrder_Exception : ListLabelException { public LL_UnknownSortOrder_Exception() { } public LL_UnknownSortOrder_Exception(string message) : base(message) { } public LL_UnknownSortOrder_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_UnknownSortOrder_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_NO_PRINTERCFG, carrying the fetched text.
    /// </summary>
    [Serializable] public class LL_NoPrinterCfg_Exception : ListLabelException { public LL_NoPrinterCfg_Exception() { } public LL_NoPrinterCfg_Exception(string message) : base(message) { } public LL_NoPrinterCfg_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_NoPrinterCfg_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_SAVEPRINTERCFG; the message is the looked-up error
    /// text.
    /// </summary>
    [Serializable] public class LL_SavePrinterCfg_Exception : ListLabelException { public LL_SavePrinterCfg_Exception() { } public LL_SavePrinterCfg_Exception(string message) : base(message) { } public LL_SavePrinterCfg_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_SavePrinterCfg_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_RESERVED, with the text fetched for that code.
    /// </summary>
    [Serializable] public class LL_Reserved_Exception : ListLabelException { public LL_Reserved_Exception() { } public LL_Reserved_Exception(string message) : base(message) { } public LL_Reserved_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_Reserved_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn maps LlError.LL_ERR_NO_VALID_PAGES to this type, carrying that code's error
    /// text.
    /// </summary>
    [Serializable] public class LL_NoValidPages_Exception : ListLabelException { public LL_NoValidPages_Exception() { } public LL_NoValidPages_Exception(string message) : base(message) { } public LL_NoValidPages_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_NoValidPages_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NOT_IN_HOST_PRINTER_MODE, with the fetched text.
    /// </summary>
    [Serializable] public class LL_NotInHostPrinterMode_Exception : ListLabelException { public LL_NotInHostPrinterMode_Exception() { } public LL_NotInHostPrinterMode_Exception(string message) : base(message) { } public LL_NotInHostPrinterMode_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_NotInHostPrinterMode_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_NOT_FINISHED; the message is the looked-up text.
    /// </summary>
    [Serializable] public class LL_NotFinished_Exception : ListLabelException { public LL_NotFinished_Exception() { } public LL_NotFinished_Exception(string message) : base(message) { } public LL_NotFinished_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_NotFinished_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// CheckReturn throws this for LlError.LL_ERR_BUFFER_TOO_SMALL, carrying the error text for
    /// that code.
    /// </summary>
    [Serializable] public class LL_BufferTooSmall_Exception : ListLabelException { public LL_BufferTooSmall_Exception() { } public LL_BufferTooSmall_Exception(string message) : base(message) { } public LL_BufferTooSmall_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_BufferTooSmall_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }
    /// <summary>
    /// Thrown by CheckReturn for LlError.LL_ERR_BAD_CODEPAGE, the last LlError-named case before
    /// the literal codes.
    /// </summary>
    [Serializable] public class LL_BadCodePage_Exception : ListLabelException { public LL_BadCodePage_Exception() { } public LL_BadCodePage_Exception(string message) : base(message) { } public LL_BadCodePage_Exception(string message, Exception innerException) : base(message, innerException) { } protected LL_BadCodePage_Exception(SerializationInfo info, StreamingContext context) : base(info, context) { } }

}
