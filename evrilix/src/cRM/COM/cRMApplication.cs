/*
 * Wraps a late-bound automation object of the relationship manager and exposes its properties and
 * methods as typed .NET members. A constructor first obtains that object (the running instance for
 * the ProgID, a new instance, an instance found by process id, or an object already in hand). It
 * then attaches a Finalizer to the object and adds the wrapper to ObjectRefList.Instance. After
 * that, every member forwards by name through Type.InvokeMember to the one stored object, passing
 * arguments positionally and turning the result into a .NET type through ToString and a Parse or
 * Convert call.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace evrilix.cRM.COM
{
    /// <summary>
    /// Nothing is cached on the .NET side: each member reads or calls the automation object again,
    /// so two wrappers around the same object see the same values.
    /// </summary>
    public class cRMApplication : IDisposable
    {
        // Class Globals...
        private object application;
        /// <summary>
        /// Assigned only once the automation object is known, so it stays null when a constructor
        /// throws before that point, a case Dispose allows for.
        /// </summary>
        private Finalizer finalizer;
        // Constant Declaration(s)...
        private string progID = "cRM.Application";


        #region Constructors and Destructors

        /// <summary>
        /// Contructor for cRMApplication
        /// </summary>
        public cRMApplication(EApplicationStartType eStartFlag)
        {
            // Create cRMApplication Object
            try
            {
                // Only GetActiveobject and CreateAlwaysNewInstance are handled; any other value reaches
                // the default branch and throws before anything is created.
                switch (eStartFlag)
                {
                    // evrilix Relationship Manager is neither running nor registered for multiple object support.
                    case EApplicationStartType.GetActiveobject:
                        // Whether a missing running instance comes back as null or as an
                        // exception, the null check after the switch turns both into the same
                        // ArgumentNullException.
                        this.application = ActiveObjects.GetActiveObject(progID);
                        break;

                    // evrilix Relationship Manager is registered for multiple object support.
                    // If an instance of evrilix Relationship Manager is already running, a reference to cRMApplication object is acquired even when multiple object support is set.
                    case EApplicationStartType.CreateAlwaysNewInstance:
                        // If the type lookup yields null, Activator.CreateInstance throws
                        // ArgumentNullException itself, which the first catch rethrows unchanged
                        // instead of replacing it with the registration message.
                        this.application = Activator.CreateInstance(ActiveObjects.GetTypeFromProgID(progID));
                        break;

                    default:
                        // Using ArgumentNullException is what lets this escape: the first catch
                        // rethrows it, whereas any other exception type would be absorbed by the
                        // general catch.
                        throw new ArgumentNullException("no valid startflag used!");
                }
            }
            catch (ArgumentNullException)
            {
                // Keeps argument errors raised inside the try from being swallowed by the general
                // catch below.
                throw;
            }
            catch (Exception)
            {
                // Any other failure while binding or creating is reduced to a null object so that
                // the single check below reports it with one message.
                this.application = null;
            }
            // Reached with null either from the catch or when the lookup returned null without
            // throwing; in both cases no Finalizer is created and the wrapper is not registered.
            if (this.application == null)
            {
                throw new ArgumentNullException("Unable to create COM-Instance for evrilix Relationship Manager! Please verifiy that the cRM-OLE-Object has been correctly registered on your system.");
            }

            // Initialize finalizer...
            this.finalizer = new Finalizer(this.application);
            // Registierung des Objektes um am Ende alle cRMApplication objecte automatisch freigeben zu koennen.
            ObjectRefList.Instance.Add(this);
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating cRMApplication!");
        }

        /// <summary>
        /// This constructor can be used in COM-Interop based objects (e.g ActiveX, Word- or Excel-Macros)
        /// </summary>
        /// <param name="olecRMApp">account COM cRM Object</param>
        private cRMApplication(object olecRMApp)
        {
            // Create cRMApplication Object...
            if (olecRMApp == null)
            {
                // Only GetcRMByProcessID calls this private constructor, and it passes only
                // non-null objects, so this throw guards any future direct use.
                throw new ArgumentNullException("Unable to create COM-Instance for evrilix Relationship Manager");
            }

            // Takes the object as given, with no ProgID lookup, so the wrapper reaches exactly the
            // instance the caller supplied.
            this.application = olecRMApp;

            // Initialize finalizer...
            this.finalizer = new Finalizer(this.application);
            // Registierung des Objektes um am Ende alle cRMApplication objecte automatisch freigeben zu koennen.
            ObjectRefList.Instance.Add(this);
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating cRMApplication!");
        }


        /// <summary>
        /// Creates a COM-Object representing the cRMApplication!
        /// </summary>
        /// <param name="processID">Session</param>
        /// <param name="alwaysReturnInstance">If true then the first cRM runing cRM instance is returned if there will be not session found!</param>
        public cRMApplication(UInt32 processID, bool alwaysReturnInstance)
        {
            object activeInstance = null;
            // The argument is unsigned, so 0 is the only value rejected here; for example,
            // processID 0 goes straight to the throw at the end.
            if (processID > 0)
            {
                // Create local cRMApplication Object...
                activeInstance = ActiveObjects.GetActiveObject(progID);
                // The running instance serves as the entry point for the process-id lookup; it
                // becomes the wrapped object only in the alwaysReturnInstance fallback.
                if (activeInstance != null)
                {
                    // Find the cRM-Application instance fo the passed process id.
                    object[] parameter = { processID };
                    // The process id travels boxed as UInt32 in the argument array, and a null
                    // result selects one of the fallback branches below.
                    object processInstance = activeInstance.GetType().InvokeMember("GetcRMByProcessID", System.Reflection.BindingFlags.InvokeMethod, null, activeInstance, parameter);
                    if (processInstance != null)
                    {
                        // Any instance found by the lookup replaces activeInstance, which is then neither
                        // stored nor released by this wrapper.
                        application = processInstance;
                        // Initialize finalizer...
                        this.finalizer = new Finalizer(this.application);
                    }
                    else if (alwaysReturnInstance)
                    {
                        // Falls back to the running instance found first instead of failing, as
                        // requested by alwaysReturnInstance.
                        application = activeInstance;
                        // Initialize finalizer...
                        this.finalizer = new Finalizer(this.application);
                    }
                    else
                    {
                        this.finalizer = new Finalizer(this.application);
                        application = null;
                        // Thrown only when a process id was given, a running instance exists, the
                        // lookup returned null and no fallback was requested.
                        throw new ArgumentNullException(string.Format("Unable to find COM-Instance for evrilix Relationship Manager with process id '{0}'", processID));
                    }
                }
                else
                {
                    // Reached when GetActiveObject returns null; an exception it throws instead
                    // passes out of this constructor unchanged, because nothing here catches.
                    throw new ArgumentNullException("Unable to find any COM-Instance for evrilix Relationship Manager");
                }
            }
            else
            {
                // Only processID 0 gets here, since UInt32 has no negative values.
                throw new ArgumentNullException("Invalid process id (> 0)");
            }

            // Registierung des Objektes um am Ende alle cRMApplication objecte automatisch freigeben zu koennen.
            ObjectRefList.Instance.Add(this);
            // Registration follows only the two success branches, so a throwing call leaves the
            // wrapper unregistered.
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating cRMApplication!");
        }



        /// <summary>
        /// The destructor runs even for objects whose constructor threw, because the allocation had
        /// already happened, so Dispose must cope with a missing finalizer.
        /// </summary>
        ~cRMApplication()
        {
            Dispose();
        }

        /// <summary>
        /// GC.SuppressFinalize is not called here, so after an explicit Dispose the destructor
        /// later calls Dispose again and reaches finalizer.Dispose a second time.
        /// </summary>
        public void Dispose()
        {
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) cRMApplication!");
            // Null when a constructor threw before creating the Finalizer, for example the
            // start-flag constructor after a failed lookup.
            if(this.finalizer != null)
            {
                this.finalizer.Dispose();
            }
        }

        #endregion

        #region Public Members

        public bool IsNull()
        {
            // For an instance whose constructor completed, application is non-null, since each
            // constructor throws on every path that would leave it null.
            if (this.application == null)
                return true;
            return false;
        }

        public string AppDir
        {
            get
            {
                // Each read goes to the automation object again; a null result throws
                // NullReferenceException at ToString.
                return application.GetType().InvokeMember("AppDir",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null).ToString();
            }
        }

        /// <summary>
        /// Returns the server directory of the application as a local path.
        ///</summary>
        public string ServerAppDir
        {
            get
            {
                // Binds to the automation member named ServerDir, so the .NET property name
                // differs from the name that is actually called.
                return application.GetType().InvokeMember("ServerDir",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null).ToString();
            }
        }

        /// <summary>
        /// Returns the application title.
        ///</summary>
        public string AppTitle
        {
            get
            {
                return application.GetType().InvokeMember("AppTitle",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null).ToString();
            }
        }

        /// <summary>
        /// Returns the object corresponding to the current project.
        ///</summary>
        public Project CurrentProject
        {
            get
            {
                // Bound as a method call rather than a property get; a null result gives null,
                // otherwise a fresh Project wrapper is created on every read.
                object retObj =
application.GetType().InvokeMember("CurrentProject",
                    System.Reflection.BindingFlags.InvokeMethod,
                       null, application, null);
                if (retObj == null)
                    return null;
                return new Project(retObj);
            }
        }

        /// <summary>
        /// Gets the name of the database server.
        /// </summary>
        public string DBServerName
        {
            get
            {
                return application.GetType().InvokeMember("DBServerName",
                     System.Reflection.BindingFlags.GetProperty,
                         null, application, null).ToString();
            }
        }

        /// <summary>
        /// Specifies the application dialog form.
        /// </summary>
        public DialogForm DialogForm
        {
            get
            {
                // Same null-to-null mapping as CurrentProject, with a new DialogForm wrapper built
                // on each read.
                object retObj =
                 application.GetType().InvokeMember("DialogForm",
                     System.Reflection.BindingFlags.GetProperty,
                        null, application, null);
                if (retObj == null)
                    return null;
                return new DialogForm(retObj);
            }
        }

        public Int64 Edition
        {
            get
            {
                string edition =
                   application.GetType().InvokeMember("Edition",
                     System.Reflection.BindingFlags.GetProperty,
                         null, application, null).ToString();
                // The value makes a round trip through its string form: "3" gives 3, non-numeric
                // text throws FormatException, and values beyond Int64 throw OverflowException.
                return Convert.ToInt64(edition);
            }
        }


        /// <summary>
        /// Returns the version of the file
        /// </summary>
        public Int64 FileVersion
        {
            get
            {
                // Int64.Parse uses the current culture; an integral value such as 1024 prints as
                // "1024" and parses back unchanged.
                return Int64.Parse(application.GetType().InvokeMember("FileVersion",
                         System.Reflection.BindingFlags.GetProperty,
                             null, application, null).ToString());
            }
        }

        /// <summary>
        /// Returns the main window handle of the application.
        ///</summary>
        public Int64 MainWindowHandle
        {
            get
            {
                object retObj =
application.GetType().InvokeMember("MainWindowHandle",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null);
                // The handle is parsed from the decimal string of the boxed value, so a handle of
                // 0x1A2B comes back as 6699.
                return Int64.Parse(retObj.ToString());
            }
        }

        public PhoneManager PhoneManager
        {
            get
            {
                // Bound with the lower-case member name phonemanager; a null result gives null
                // instead of a wrapper.
                object retObj =
                application.GetType().InvokeMember("phonemanager",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null);
                if (retObj != null)
                    return new PhoneManager(retObj);
                return null;
            }
        }

        /// <summary>
        /// Returns the session's unique identifier.
        ///</summary>
        public UInt32 ProcessID
        {
            get
            {
                // Parsed as UInt32, the same type that the process-id constructor and
                // GetcRMByProcessID accept, so the value can be passed straight back to them.
                return UInt32.Parse(application.GetType().InvokeMember("ProcessID",
                                                            System.Reflection.BindingFlags.GetProperty,
                                                            null, application, null).ToString());
            }
        }

        /// <summary>
        /// Returns the version of the product.
        ///</summary>
        public Int64 ProductVersion
        {
            get
            {
                object retObj =
application.GetType().InvokeMember("ProductVersion",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null);
                return Int64.Parse(retObj.ToString());
            }
        }

        /// <summary>
        /// Returns the serial number of the application.
        ///</summary>
        public string SerialNumber
        {
            get
            {
                object retObj =
application.GetType().InvokeMember("SerialNumber",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null);
                // Returned as the string form of whatever the automation object yields, with no
                // parsing or checking.
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the temporary directory of the application.
        ///</summary>
        public string TempDir
        {
            get
            {
                object retObj =
application.GetType().InvokeMember("TempDir",
                    System.Reflection.BindingFlags.GetProperty,
                       null, application, null);
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Specifies the time manager type.
        /// </summary>
        public Int64 TimeManagerType
        {
            get
            {
                object tmMode =
application.GetType().InvokeMember("timemanagerType",
                    System.Reflection.BindingFlags.GetProperty,
                   null, application, null);
                // Parsed from the string form of timemanagerType: "2" yields 2, and non-numeric
                // text throws FormatException.
                return Int64.Parse(tmMode.ToString());
            }
        }

        /// <summary>
        /// Returns a value indicating whether the application is running in trial mode.
        ///</summary>
        public bool TrialVersion
        {
            // bool.Parse accepts "True" or "False" in any letter case, which is what a boxed bool
            // prints; a numeric result such as "-1" would throw FormatException.
            get
            {
                // determines if the application is in trial mode
                bool value =
                    bool.Parse(application.GetType().InvokeMember("TrialVersion",
                         System.Reflection.BindingFlags.GetProperty,
                         null, application, null).ToString());
                return value;

            }
        }

        /// <summary>
        /// Returns the language used, defined in the application management options.
        ///</summary>
        public int UILanguageID
        {
            get
            {
                string lcStr =
                    application.GetType().InvokeMember("UILanguageID",
                        System.Reflection.BindingFlags.GetProperty,
                           null, application, null).ToString();
                // Convert.ToInt32 limits the value to Int32, so "7" gives 7 while anything above
                // 2147483647 throws OverflowException.
                return Convert.ToInt32(lcStr);

            }
        }

        /// <summary>
        /// Returns the version of the application.
        ///</summary>
        public Int64 Version
        {
            get
            {
                return Int64.Parse(application.GetType().InvokeMember("Version",
                         System.Reflection.BindingFlags.GetProperty,
                         null, application, null).ToString());
            }
        }


        /// <summary>
        /// Makes the application visible or invisible.
        /// </summary>
        public bool Visible
        {
            get
            {
                // determines if the application is visible
                bool value =
                    bool.Parse(application.GetType().InvokeMember("Visible",
                         System.Reflection.BindingFlags.GetProperty,
                         null, application, null).ToString());
                return value;

            }
            set
            {
                // The new value is sent as the single SetProperty argument, and the getter reads
                // the state back from the automation object rather than from any field here.
                object[] par = { value };
                application.GetType().InvokeMember("Visible",
                    System.Reflection.BindingFlags.SetProperty,
                        null, application, par);

            }
        }

        public bool CheckAbortedWaitDlg()
        {
            object retObj =
                      application.GetType().InvokeMember("CheckAbortedWaitDlg",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, null);
            // The boolean answer is recovered from its string form, so a result other than "True"
            // or "False" throws FormatException.
            return bool.Parse(retObj.ToString());
        }


        public string ConvertHTML2PlainText(string input)
        {
            object[] par = { input };

            object retObj =
                      application.GetType().InvokeMember("ConvertHTML2PlainText",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }


        public DateTime ConvertLocalToUTCDateTime(DateTime localDateTime)
        {
            object[] par = { localDateTime };

            object retObj =
                      application.GetType().InvokeMember("ConvertLocalToUTCDateTime",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            // The result is rebuilt from its current-culture string by DateTime.Parse, and the
            // default format has no fractional seconds, so 10:15:30.500 comes back as 10:15:30.
            return DateTime.Parse(retObj.ToString());
        }


        public string ConvertPlainText2HTML(string input)
        {
            object[] par = { input };

            object retObj =
                      application.GetType().InvokeMember("ConvertPlainText2HTML",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }

        public DateTime ConvertUTCToLocalDateTime(DateTime UTCDateTime)
        {
            object[] par = { UTCDateTime };

            object retObj =
                      application.GetType().InvokeMember("ConvertUTCToLocalDateTime",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            // Uses the same string round trip as ConvertLocalToUTCDateTime, so the parsed result
            // has DateTimeKind.Unspecified whatever kind the automation object returned.
            return DateTime.Parse(retObj.ToString());
        }


        public string CreateTempFile(string sPrefix, string sFileExtension, bool bAutoRemove)
        {
            // Arguments are positional: the prefix, the extension and then the auto-remove flag
            // must stay in this order in the array.
            object[] par = { sPrefix, sFileExtension, bAutoRemove };

            object retObj =
                      application.GetType().InvokeMember("CreateTempFile",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }


        public void DebugOutput(string output)
        {
            object[] par = { output  };

            // No return value is read, so any failure surfaces only as an exception from
            // InvokeMember.
            application.GetType().InvokeMember("DebugOutput",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }

        public string Decrypt(string input, string key)
        {
            // Both strings are forwarded unchanged in text-then-key order, and the result is the
            // ToString of what comes back.
            object[] par = { input, key };

            object retObj =
                      application.GetType().InvokeMember("Decrypt",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }


        public string DialogSelectDir(string sTitle, bool bOpenFileDlg, string sInitialPath, Int64 dwFlags)
        {
            // dwFlags is boxed as Int64 and sent in fourth position, after the title, the
            // open-dialog flag and the initial path.
            object[] par = { sTitle, bOpenFileDlg, sInitialPath, dwFlags };

            object retObj =
                      application.GetType().InvokeMember("DialogSelectDir",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }

        public string DialogSelectFile(string sTitle, bool bOpenFileDlg, string sInitialPath, string sFileFilter, Int64 dwFlags)
        {
            // Same layout as DialogSelectDir, with the file filter inserted before dwFlags.
            object[] par = { sTitle, bOpenFileDlg, sInitialPath, sFileFilter, dwFlags };

            object retObj =
                      application.GetType().InvokeMember("DialogSelectFile",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }

        public string Encrypt(string input, string key)
        {
            // Takes the same argument order as Decrypt: the text first, then the key.
            object[] par = { input, key };

            object retObj =
                      application.GetType().InvokeMember("Encrypt",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }

        public void EndWaitDlg()
        {
            application.GetType().InvokeMember("EndWaitDlg",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, null);
        }

        public cRMApplication GetcRMByProcessID(UInt32 processID)
        {
            object[] par = { processID };

            // A non-null result gets its own wrapper, Finalizer and registration through the
            // private constructor; a null result is returned as null rather than thrown.
            object retObj =
                      application.GetType().InvokeMember("GetcRMByProcessID",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            if (retObj != null)
                return new cRMApplication(retObj);
            return null;
        }

        public string GetIniProfileString(string section, string property, string defaultValue, string iniFile)
        {
            // The four strings go in section, property, default and file order, matching
            // SetIniProfileString, which sends its value in the third position.
            object[] par = { section, property, defaultValue, iniFile };

            object retObj =
                      application.GetType().InvokeMember("GetIniProfileString",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return retObj.ToString();
        }

        public string GetOptionString()
        {
            object retObj =
                      application.GetType().InvokeMember("GetOptionString",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, null);
            return retObj.ToString();
        }

        public UInt32 GetTickCount()
        {
            object retObj =
                      application.GetType().InvokeMember("GetTickCount",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, null);
            // UInt32.Parse throws OverflowException for negative text such as "-1", so the result
            // must lie between 0 and 4294967295.
            return UInt32.Parse(retObj.ToString());
        }

        public string GetTimeStamp()
        {
            object retObj =
                      application.GetType().InvokeMember("GetTimeStamp",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, null);
            return retObj.ToString();
        }

        public bool InvokeMenu(Int64 menuID, bool synchron)
        {
            // menuID and the synchron flag are sent in that order, and the boolean answer is
            // parsed from its string form.
            object[] par = { menuID , synchron  };

            object retObj =
                      application.GetType().InvokeMember("InvokeMenu",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// Open a project for the current user.
        /// </summary>
        public Project Login(string projectpath, string userName, string userPW)
        {
            Project proj = null;
            // Reads CurrentProject first, which itself calls the automation object, and logs in
            // only when that read returns null.
            if (this.CurrentProject == null)
            {
                object[] par = { projectpath, userName, userPW };
                object retObj =
                          application.GetType().InvokeMember("Login",
                              System.Reflection.BindingFlags.InvokeMethod,
                                 null, application, par);

                // A null result from the login call yields null instead of an exception, so
                // callers must check the returned Project.
                if (retObj != null)
                    proj = new Project(retObj);
            }
            else
            {
                // Raised whenever a project is already open, before any credentials are sent.
                throw new InvalidOperationException("Login to a project while another project is loaded is not possible");
            }

            return proj;
        }


        public bool SendMail(string address, string subject, string content, string files, Int64 showDialog)
        {
            object[] par = { address, subject, content, files, showDialog };

            object retObj =
                      application.GetType().InvokeMember("SendMail",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            // All five arguments are passed through as given, with showDialog boxed as Int64 last,
            // and the outcome is parsed with bool.Parse.
            return bool.Parse(retObj.ToString());
        }

        public void SetIniProfileString(string section, string property, string value, string iniFile)
        {
            object[] par = { section, property, value, iniFile };

            application.GetType().InvokeMember("SetIniProfileString",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }

        public void SetOptionString(string flag, string optionVal)
        {
            object[] par = { flag, optionVal };

            // The flag and the value go in that order; nothing is returned or checked afterwards.
            application.GetType().InvokeMember("SetOptionString",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }

        public void SetWaitDlgText(string text)
        {
            object[] par = { text };

            application.GetType().InvokeMember("SetWaitDlgText",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }

        /// <summary>
        /// StartWaitDlg, SetWaitDlgText, CheckAbortedWaitDlg and EndWaitDlg each make one
        /// independent call, and the wrapper holds no state linking them, so their order is left to
        /// the caller.
        /// </summary>
        public void StartWaitDlg(string text, bool cancel)
        {
            object[] par = { text, cancel  };

            application.GetType().InvokeMember("StartWaitDlg",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }


        public void SetDBConnectInfo(string dbServer, string dbUser, string dbPwd, bool windowsAuth, Int32 dbSystem)
        {
            object[] par = { dbServer, dbUser, dbPwd, windowsAuth, dbSystem };

            // The five values are sent positionally, with dbSystem boxed as Int32 last; nothing is
            // returned or checked.
            application.GetType().InvokeMember("SetDBConnectInfo",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }

        public void SetDoRestart(string projectToLoadNextTime)
        {
            object[] par = { projectToLoadNextTime  };

            application.GetType().InvokeMember("SetDoRestart",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, application, par);
        }

        public bool FetchGlobalConfigFile(string srcfilepath, string dstfilepath)
        {
            // srcfilepath is sent first and dstfilepath second, and the success flag comes back
            // through bool.Parse.
            object[] par = { srcfilepath, dstfilepath };

            object retObj =
                      application.GetType().InvokeMember("FetchGlobalConfigFile",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return bool.Parse(retObj.ToString());
        }

        public bool StoreGlobalConfigFile(string filepath, string localfilepath)
        {
            // filepath is sent first and localfilepath second; as with FetchGlobalConfigFile, any
            // result that is not "True" or "False" throws FormatException.
            object[] par = { filepath, localfilepath };

            object retObj =
                      application.GetType().InvokeMember("StoreGlobalConfigFile",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, application, par);
            return bool.Parse(retObj.ToString());
        }

        #endregion
    }
}
