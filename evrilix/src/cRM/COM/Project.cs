/*
 * Wraps one late-bound project object and forwards every property and method by name through
 * Type.InvokeMember. Scalar results come back as objects and are turned into strings with
 * ToString, or into numbers and booleans by parsing that text. Object results such as views,
 * users, the document manager or the time manager are wrapped in a new wrapper instance on each
 * read or call, and a null object result becomes a null reference instead of a wrapper. A null
 * scalar result instead throws when ToString is called on it. The wrapped object is required to be
 * non-null from construction on, and Dispose hands release to the Finalizer built in the
 * constructor.
 */
using System;
using System.Windows.Forms;



namespace evrilix.cRM.COM
{
    /// <summary>
    /// Wraps one late-bound project object; lifetime handling follows the same Finalizer and
    /// ObjectRefList pattern as cRMApplication.
    /// </summary>
    public class Project : IDisposable
    {
        #region Private Members

        /// <summary>
        /// The late-bound automation object every member calls; it is assigned only in the
        /// constructor and never replaced, so it stays non-null for the wrapper's whole life.
        /// </summary>
        private object project;
        /// <summary>
        /// Receives the project object at construction; Dispose only forwards to it, so release of
        /// the wrapped object runs through this field and not through this class directly.
        /// </summary>
        private Finalizer finalizer;
     
        #endregion


  
        #region Construtors and Destructors

        /// <summary>
        /// Takes the raw object handed out by the automation side, for example from
        /// cRMApplication.CurrentProject or cRMApplication.Login.
        /// </summary>
        public Project(object project)
        {
            // The message text is passed as the paramName argument of ArgumentNullException, so it
            // shows up in the parameter name slot of the exception message.
            if (project == null)
            {
               // A null project is rejected up front, unlike ListViews, which stores null as
               // given.
               throw new ArgumentNullException("Parameter 'project' is null!");
            }

            // Stored as passed, so this wrapper and the code that created it hold the same COM
            // reference.
            this.project = project;

            // The Finalizer is created before registration, so every registered Project can always
            // be released.
            this.finalizer = new Finalizer(this.project);
            // Registierung des Objektes um am Ende alle Projekt objecte automatisch freigeben zu koennen.
            ObjectRefList.Instance.Add(this);
            // Written only after registration, so each trace line here stands for a wrapper that
            // reached ObjectRefList.
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating Project!");
        }

        /// <summary>
        /// Runs Dispose from the finalizer thread; no GC.SuppressFinalize call is made, so this
        /// also runs after an explicit Dispose.
        /// </summary>
        ~Project()
        {
            // Only the finalizer field is used by Dispose; the project field is left untouched.
            Dispose();
        }

        /// <summary>
        /// Each call, whether explicit or from the destructor, forwards again to Finalizer.Dispose;
        /// the project field is not cleared by it.
        /// </summary>
        public void Dispose()
        {
            // Paired with the creation trace line, so created and disposed counts can be compared
            // in trace output.
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Project!");
            // The field is set whenever the constructor completes; it is null only when the
            // constructor threw first, for example on a null project, and the destructor still
            // runs on that object.
            if(this.finalizer != null)
            {
                this.finalizer.Dispose();
            }
        }

        #endregion



        #region Public Members

        /// <summary>
        /// Returns the currently active view.
        ///</summary>
        public ListViews ActiveViews
        {
            get
            {
                // Each read creates a new registered ListViews wrapper; repeated reads add more
                // entries to ObjectRefList.
                object obj =
                project.GetType().InvokeMember("ActiveViews",
                                       System.Reflection.BindingFlags.GetProperty,
                                          null, project, null);
                // A null result yields null rather than a ListViews wrapper around null, even
                // though ListViews itself would accept and store null.
                if (obj != null)
                    return new ListViews(obj);
                return null;


            }
        }

        /// <summary>
        /// Specifies the CompanyInfo  object.
        /// </summary>
        public CompanyInfo CompanyInfo
        {
            // Each read builds a new CompanyInfo wrapper around whatever object the automation
            // side returns.
            get
            {
                object obj =
                project.GetType().InvokeMember("CompanyInfo",
                       System.Reflection.BindingFlags.GetProperty,
                          null, project, null);
                if (obj != null)
                    return new CompanyInfo(obj);
                return null;
            }
        }

        /// <summary>
        /// Returns the name of the current user.
        ///</summary>
        public string CurrentUser
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("CurrentUser",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                // A null CurrentUser result throws NullReferenceException here rather than
                // returning null.
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the database name of the project.
        ///</summary>
        public string DatabaseName
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("DatabaseName",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                // The database name is returned exactly as the text form of the automation result.
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the database type.
        ///</summary>
        public Int64 DBSystemType
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("DBSystemType",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                // Parsed from the text form under the current culture; for example "2" becomes 2,
                // while empty, fractional or non-numeric text throws FormatException.
                return Int64.Parse(retObj.ToString());
            }
        }

        /// <summary>
        /// Returns the database version.
        ///</summary>
        public Int64 DBSystemVersion
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("DBSystemVersion",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                // Same text parse as DBSystemType, so "12" becomes 12 and a value outside the
                // Int64 range throws OverflowException.
                return Int64.Parse(retObj.ToString());
            }
        }

        /// <summary>
        /// Returns the description of the project.
        ///</summary>
        public string Description
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("Description",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Specifies the DocMngr.
        /// </summary>
        public DocMngr DocMngr
        {
            get
            {
                // Starts as null so that a null automation result falls through to the final
                // return unchanged.
                DocMngr retVal = null;
                object retObj =
                       project.GetType().InvokeMember("DocMngr",
                           System.Reflection.BindingFlags.GetProperty,
                              null, project, null);
                if (retObj != null)
                    retVal = new DocMngr(retObj);
                return retVal;
            }
        }

        /// <summary>
        /// Gets the path to the project.
        ///</summary>
        public string FilePath
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("FilePath",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                // Returned as the text form of the result; a null result throws
                // NullReferenceException.
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the ID of the project.
        ///</summary>
        public string ID
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("ID",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                // Only the ToString form is kept, so the ID is text even when the automation side
                // hands back a number.
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the name of the project.
        ///</summary>
        public string Name
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("Name",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the project directory.
        ///</summary>
        public string ProjectDir
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("ProjectDir",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Specifies the Time Manager.
        /// </summary>
        public TimeManager TimeManager
        {
            get
            {
                TimeManager retVal = null;
                // Requested under the lower-case name "timemanager"; like every other member here
                // it is resolved by name only when this getter runs.
                object retObj =
                       project.GetType().InvokeMember("timemanager",
                           System.Reflection.BindingFlags.GetProperty,
                              null, project, null);
                if (retObj != null)
                    retVal = new TimeManager(retObj);
                return retVal;
            }
        }

        /// <summary>
        /// Returns the title of the project.
        ///</summary>
        public string Title
        {
            get
            {
                object retObj =
                      project.GetType().InvokeMember("Title",
                          System.Reflection.BindingFlags.GetProperty,
                             null, project, null);
                return retObj.ToString();
            }
        }

        /// <summary>
        /// Returns the users object
        /// </summary>
        public Users Users
        {
            get
            {
                Users retVal = null;

                // Each read builds a new Users wrapper; a null result leaves retVal null.
                object retObj =
                       project.GetType().InvokeMember("Users",
                           System.Reflection.BindingFlags.GetProperty,
                              null, project, null);
                if (retObj != null)
                    retVal = new Users(retObj);
                return retVal;
            }
        }

        /// <summary>
        /// Returns the ListViewConfigs objekt.
        /// </summary>
        public ListViewConfigs ViewConfigs
        {
            get
            {
                ListViewConfigs retVal = null;
                // Same null-to-null pattern as the other object getters, building a new
                // ListViewConfigs wrapper on each read.
                object retObj = project.GetType().InvokeMember("ViewConfigs",
                            System.Reflection.BindingFlags.GetProperty,
                               null, project, null);
                if (retObj != null)
                    retVal = new ListViewConfigs(retObj);
                return retVal;
            }
        }




        #endregion

        #region Public Methods

        /// <summary>
        /// Checks a VAT ID.
        /// </summary>
        public bool CheckVATID(string VATID_1, string VATID_2, string company, string city, string ZIP,
            string street, bool print, ref string date, ref string time, ref string errorCode, ref string resultName, 
            ref string resultCity, ref string resultZIP, ref string resultStreet, ref string validFrom, ref string validTo, 
            ref string connectionError, ref string responeStream)
        {
            // Object Array definition for reference paramters passing....
            object[] oParams = { VATID_1, VATID_2, company, city, ZIP, street, print, 
                               date, time, errorCode, resultName, resultCity, resultZIP, 
                               resultStreet, validFrom, validTo, connectionError, responeStream};

            //Reference Parameter

            System.Reflection.ParameterModifier mod = new System.Reflection.ParameterModifier(18); // 18 params
            // Slots 7 to 17 (date through responeStream) are by-ref out values; slots 0 to 6 are
            // inputs only.
            mod[7] = true;
            // The incoming values of the ref strings are sent as the starting contents of their
            // slots, so whatever the caller passes in date through responeStream also reaches the
            // automation method.
            mod[8] = true;
            mod[9] = true;
            mod[10] = true;
            mod[11] = true;
            mod[12] = true;
            mod[13] = true;
            mod[14] = true;
            mod[15] = true;
            mod[16] = true;
            mod[17] = true;
            // The binder takes one ParameterModifier per argument array, so mod is wrapped in a
            // one-element array that covers all 18 slots.
            System.Reflection.ParameterModifier[] modifiers = { mod };


            // The modifier array makes the binder write the by-ref results back into oParams,
            // which is why they are read from that array afterwards.
            object retObj =
                      project.GetType().InvokeMember("CheckVATID",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, oParams, modifiers, null, null);

            // Get passed params!!
            date = oParams[7].ToString();
            // Each output is read back with ToString, so a null written into any slot throws
            // NullReferenceException after the call.
            time = oParams[8].ToString();
            errorCode = oParams[9].ToString();
            resultName = oParams[10].ToString();
            resultCity = oParams[11].ToString();
            resultZIP = oParams[12].ToString();
            resultStreet = oParams[13].ToString();
            validFrom = oParams[14].ToString();
            validTo = oParams[15].ToString();
            connectionError = oParams[16].ToString();
            // Slot indexes here must stay in step with the order of oParams; slot 17 is the last
            // of the 18 values.
            responeStream = oParams[17].ToString();

            // The return value is read only after every out value has been copied, so a parse
            // failure here still leaves the ref arguments set.
            return bool.Parse(retObj.ToString());
        }


        /// <summary>
        /// media, outputFileName and reportName are passed positionally in that order, and the
        /// result is parsed as a boolean.
        /// </summary>
        public bool ExecuteInstantReportByDescription(string media, string outputFileName, string reportName)
        {
            object[] par = { media, outputFileName, reportName  };

            object retObj =
                      project.GetType().InvokeMember("ExecuteInstantReportByDescription",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            // bool.Parse accepts only "True" or "False" text, ignoring case and surrounding white
            // space, so a numeric result such as "1" throws FormatException.
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// The overload with the silent argument passes a fourth value to the same automation
        /// method; the three-argument form leaves it to the method's own default.
        /// </summary>
        public bool ExecuteInstantReportByDescription(string media, string outputFileName, string reportName, bool silent)
        {
            object[] par = { media, outputFileName, reportName, silent  };

            object retObj =
                      project.GetType().InvokeMember("ExecuteInstantReportByDescription",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// Same argument order as the description-based call; only the automation member name
        /// differs.
        /// </summary>
        public bool ExecuteInstantReportByName(string media, string outputFileName, string reportName)
        {
            object[] par = { media, outputFileName, reportName  };

            object retObj =
                      project.GetType().InvokeMember("ExecuteInstantReportByName",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }


        /// <summary>
        /// Adds silent as a fourth positional argument, like the matching description-based
        /// overload.
        /// </summary>
        public bool ExecuteInstantReportByName(string media, string outputFileName, string reportName, bool silent)
        {
            object[] par = { media, outputFileName, reportName, silent  };

            object retObj =
                      project.GetType().InvokeMember("ExecuteInstantReportByName",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }


        /// <summary>
        /// The script text travels as the single argument; the boolean result is parsed the same
        /// way as the report calls.
        /// </summary>
        public bool ExecuteScriptByCode(string code)
        {
            object[] par = { code  };

            object retObj =
                      project.GetType().InvokeMember("ExecuteScriptByCode",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }


        /// <summary>
        /// The path is passed through unchanged; no check for existence is made on this side.
        /// </summary>
        public bool ExecuteScriptByFilename(string scriptFilePath)
        {
            object[] par = { scriptFilePath  };

            object retObj =
                      project.GetType().InvokeMember("ExecuteScriptByFilename",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// Same single-path call shape as ExecuteScriptByFilename, against a different automation
        /// member.
        /// </summary>
        public bool ExecuteWorkflowByFilename(string filePath)
        {
            object[] par = { filePath };

            object retObj =
                      project.GetType().InvokeMember("ExecuteWorkflowByFilename",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// srcFilePath is passed first and destFilePath second, in the order the automation method
        /// receives them.
        /// </summary>
        public bool FetchConfigFile(string srcFilePath, string destFilePath)
        {
            object[] par = { srcFilePath, destFilePath };

            object retObj =
                      project.GetType().InvokeMember("FetchConfigFile",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// sDefault is only forwarded as the second argument; no default is applied here, so a null
        /// result still throws in ToString.
        /// </summary>
        public string GetGlobalProperty(string name, string sDefault)
        {
            object[] par = { name, sDefault };

            object retObj =
                      project.GetType().InvokeMember("GetGlobalProperty",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return retObj.ToString();
        }

        /// <summary>
        /// Same name-then-default shape as GetGlobalProperty, against the session-level member.
        /// </summary>
        public string GetSessionProperty(string name, string defaultValue)
        {
            object[] par = { name, defaultValue };

            object retObj =
                      project.GetType().InvokeMember("GetSessionProperty",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return retObj.ToString();
        }

        /// <summary>
        /// Same name-then-default shape, against the user-level member.
        /// </summary>
        public string GetUserProperty(string name, string sDefault)
        {
            object[] par = { name, sDefault };

            object retObj =
                      project.GetType().InvokeMember("GetUserProperty",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return retObj.ToString();
        }


        /// <summary>
        /// A null automation result becomes a null View reference, so callers must check before
        /// use.
        /// </summary>
        public View OpenActiveViewByName(string viewName)
        {
            object[] par = { viewName  };

            object retObj =
                      project.GetType().InvokeMember("OpenActiveViewByName",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            if (retObj != null)
                return new View(retObj);
            return null;
        }

        /// <summary>
        /// Each call wraps the returned object in a new View, so repeated calls give distinct
        /// wrapper instances.
        /// </summary>
        public View OpenNewViewByName(string viewName)
        {
            object[] par = { viewName  };

            object retObj =
                      project.GetType().InvokeMember("OpenNewViewByName",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            if (retObj != null)
                return new View(retObj);
            return null; 
        }

        /// <summary>
        /// initialFilter is passed as a second positional argument to the same automation method as
        /// the one-argument overload.
        /// </summary>
        public View OpenNewViewByName(string viewName, string initialFilter)
        {
            object[] par = { viewName, initialFilter  };

            object retObj =
                      project.GetType().InvokeMember("OpenNewViewByName",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            if (retObj != null)
                return new View(retObj);
            return null;
        }



        /// <summary>
        /// No result is read; any failure surfaces only as an exception thrown out of InvokeMember.
        /// </summary>
        public void SetGlobalProperty(string name, string sString)
        {
            object[] par = { name, sString };

            project.GetType().InvokeMember("SetGlobalProperty",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, project, par);
        }

        /// <summary>
        /// Passes the property name and value in that order and reads no result.
        /// </summary>
        public void SetSessionProperty(string property, string value)
        {
            object[] par = { property, value };

            project.GetType().InvokeMember("SetSessionProperty",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, project, par);
        }

        /// <summary>
        /// Same name-then-value order as SetGlobalProperty, against the user-level member.
        /// </summary>
        public void SetUserProperty(string name, string sString)
        {
            object[] par = { name, sString  };

            project.GetType().InvokeMember("SetUserProperty",
                System.Reflection.BindingFlags.InvokeMethod,
                   null, project, par);
        }

        /// <summary>
        /// filePath and localFilePath are passed in that order, and the result is parsed like the
        /// other boolean calls.
        /// </summary>
        public bool StoreConfigFile(string filePath, string localFilePath)
        {
            object[] par = { filePath, localFilePath };

            object retObj =
                      project.GetType().InvokeMember("StoreConfigFile",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, project, par);
            return bool.Parse(retObj.ToString());
        }

        #endregion
    }
}
