/*
 * Collects fixed settings as static readonly fields grouped into nested structs that hold no
 * instance data, so each value is read as Constants.GROUP.NAME, and declares delegate types for
 * error reports, named function calls and getter and setter callbacks. Most values are literals;
 * only the LOGGER group computes its values from the running environment when the type is
 * initialized. Because these are readonly fields rather than const, callers read them at run time
 * instead of having them copied in when compiled.
 */
using System;
using System.Linq;
using System.Diagnostics;
using System.IO;

namespace evrilix.CSharpScript.Utilities
{
    public static class Constants
    {
        public struct CACHE
        {
            public static readonly int DEFAULTCACHEDITEMS = 50;

            public static readonly String DEBUGSCRIPTPOSTFIX = "_DebugInformationIncludedInScript";

            public static readonly String DEFAULTCACHENAME = "evrilixCSharpScriptDefaultCacheDir";
        }

        public struct COMPILER
        {
            public static readonly String ASSEMBLYNAME = "evrilix.CSharpScript.ScriptAssembly";
        }

        public struct CSHARPSCRIPTENGINE
        {
            public static readonly String CACHEFILENAME = "evrilixCSharpScriptCache_v3.cache";

            public static readonly String TEMPFOLDERPREFIX = "evrilixCSharpScript_";
        }

        public struct EXE
        {
            public static readonly String SCRIPTFILEEXTENSION = "csscript";
        }

        public struct LOGGER
        {
            /// <summary>
            /// Resolved once, at type initialization: Path.Combine joins the temp directory from
            /// Path.GetTempPath with the file name, so a later change to the temp location does not
            /// move the log.
            /// </summary>
            public static readonly String LOGFILENAME = Path.Combine(Path.GetTempPath(), "evrilixCSharpScript.log");

            /// <summary>
            /// Formatting with a single "{0}" placeholder yields the process name unchanged; it is
            /// read from the current process once and never refreshed.
            /// </summary>
            public static readonly String PROCESSNAME = String.Format("{0}", Process.GetCurrentProcess().ProcessName);

            /// <summary>
            /// Builds a string of ten spaces by repeating the space character ten times and turning
            /// that sequence into the char array the string constructor takes.
            /// </summary>
            public static readonly String WHITESPACEINDENT = new string(Enumerable.Repeat(' ', 10).ToArray());
        }

        public struct MISC
        {
            public static readonly String INTERFACEMODULENAME = "evrilix.CSharpScript23.Interface.x86";

            public static readonly String ENGINEMODULENAME = "evrilix.CSharpScript23.Engine.x86";
        }

        public struct PARSER
        {
            public static readonly String CONSTPROPERTYFIELDPREFIX = "_";

            public static readonly String COPYRIGHTTEXT = "Copyright © evrilix GmbH";

            public static readonly String CRMFIELDNAME = "cRM";

            public static readonly String DUMMYMETHODNAME = "MethodToBeReplacedByMain_IG2A683HSE1M";

            public static readonly String ENTRYPOINTMETHODNAME = "Main";

            public static readonly String GENERICFUNCTIONNAME = "GenericFunctionHandler";

            public static readonly String GENERICGETTERNAME = "GenericGetterMethod";

            public static readonly String GENERICSETTERNAME = "GenericSetterMethod";

            public static readonly String HOSTAPPFIELDNAME = "HostApp";

            public static readonly String MAINCLASSNAME = "CSharpScript";

            public static readonly String NAMESPACENAME = "evrilixCSharpScript";

            public static readonly String SCRIPTOBJECTNAME = "WScript";

            public static readonly String SQLSHELLFIELDNAME = "SQLShell";
        }
    }

    //Delegates
    public delegate void ErrorHandler(string lineText, int line, int position, string errorMessage);
    public delegate object FunctionHandler(string objectName, string variableName, object[] parameter);
    public delegate void InvokeDelegate();
    public delegate object VarHandlerGet(string objectName, string variableName);
    public delegate void VarHandlerSet(string objectName, string variableName, object parameter);
}
