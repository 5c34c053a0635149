/*
 * Hosts a script run. Callers register host objects, delegates, properties and methods into the
 * shared ScriptObjectsContainer. ProcessScript then either reuses a cached compiled assembly for
 * the same script text or parses, compiles and caches a new one. Both paths end in InvokeScript,
 * which builds an Invoker and gives it the assembly path, the references to copy and a resolver
 * for assemblies the script needs. AbortExecution reaches that same Invoker under a lock from
 * another thread. Errors go to the static ErrorHandler when UseErrorCallback is set and to a
 * message box otherwise; process-wide handlers save or clear the cache on exit.
 */
using evrilix.cRM.COM;
using evrilix.CSharpScript.Utilities;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Instances keep their registrations in SOC. The exit and unhandled-exception handlers, the
    /// error callback and the subscription flag are static and shared by every engine in the
    /// process.
    /// </summary>
    [Serializable]
    public class CSharpScriptEngine
    {
        /// <summary>
        /// Guards the one-time event subscription when engines are constructed on different
        /// threads.
        /// </summary>
        private static readonly object _eventLock = new object();
        /// <summary>
        /// Guards reads and writes of _invoker between InvokeScript and AbortExecution.
        /// </summary>
        private static readonly object _invokerLock = new object();

        /// <summary>
        /// Holds the registrations made before ProcessScript. The parser reads it, and the Invoker
        /// passes its field values and host objects into the script's domain.
        /// </summary>
        internal ScriptObjectsContainer SOC = new ScriptObjectsContainer();

        /// <summary>
        /// Static, so the handlers are attached once per process, bound to whichever engine is
        /// constructed first.
        /// </summary>
        private static bool _alreadySubscribedToEvent { get; set; }
        /// <summary>
        /// Set only while InvokeScript runs and null otherwise, which makes AbortExecution log and
        /// do nothing.
        /// </summary>
        private Invoker _invoker;
        /// <summary>
        /// Set by InitializeDomain and zero until then; it keys the app-domain context used by
        /// runs, aborts and resets.
        /// </summary>
        private uint _domainID;
        /// <summary>
        /// When true, Invoker skips copying referenced assemblies into the base directory and runs
        /// directly.
        /// </summary>
        private bool _skipAssemblyCopy;

        /// <summary>
        /// Set through AddErrorCallback and read both here and by Invoker when reporting failures.
        /// </summary>
        internal static ErrorHandler ErrorHandler { get; private set; }

        /// <summary>
        /// When false, or when no callback is registered, errors are shown in a message box
        /// instead.
        /// </summary>
        public static bool UseErrorCallback { get; set; } = false;
        /// <summary>
        /// Defaults to true in the constructor; when false, ProcessScript drops any request for
        /// debug information.
        /// </summary>
        public bool AllowDebug { get; set; }

        public CSharpScriptEngine()
        {
            AllowDebug = true;
            // The flag is checked and set inside the lock, so engines created concurrently cannot
            // attach the handlers twice.
            lock (_eventLock)
            {
                if (!_alreadySubscribedToEvent)
                {
                    AppDomain.CurrentDomain.ProcessExit += new EventHandler(CurrentDomain_ProcessExit);
                    AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(CurrentDomain_UnhandledException);
                    _alreadySubscribedToEvent = true;
                }
            }
        }

        public void AbortExecution()
        {
            // Holding the lock keeps InvokeScript from clearing _invoker between the null check
            // and the call.
            lock (_invokerLock)
            {
                if (_invoker != null)
                {
                    _invoker.AbortExecution(_domainID);
                }
            }
        }

        /// <summary>
        /// Accepts only the three host field names the parser knows; other names and null dispatch
        /// objects are ignored. The first registration for a name wins: a later call with the same
        /// name keeps the old dispatch object and leaves the process ID unchanged.
        /// </summary>
        public void AddHostObject(string name, object dispatch, uint processID)
        {
            if (dispatch != null)
            {
                if (name == Constants.PARSER.CRMFIELDNAME || name == Constants.PARSER.SQLSHELLFIELDNAME || name == Constants.PARSER.HOSTAPPFIELDNAME)
                {
                    HostObjectDefinition hod = SOC.HostObjects.Find(p => p.Name == name);
                    if (hod == null)
                    {
                        hod = new HostObjectDefinition(name);
                        hod.DispatchObject = dispatch;
                        // ProcessID is static, so it is shared by all host objects and holds the
                        // ID from the most recent new registration.
                        HostObjectDefinition.ProcessID = processID;
                        SOC.HostObjects.Add(hod);
                    }
                }
            }
        }

        /// <summary>
        /// Only the getter, setter and function handler delegate types are stored, once per name;
        /// any other object is ignored.
        /// </summary>
        public void AddDelegate(string name, object delegateObject)
        {
            if (delegateObject is VarHandlerGet || delegateObject is VarHandlerSet || delegateObject is FunctionHandler)
            {
                // Find returns a default pair with a null Value when the name is absent, so a null
                // Value means the name is not yet registered.
                if (SOC.FieldValues.Find(del => del.Key == name).Value == null)
                {
                    SOC.FieldValues.Add(new KeyValuePair<string, object>(name, delegateObject));
                }
            }
        }

        /// <summary>
        /// Registers a property once per name, whatever its parent; a second call with the same
        /// name is ignored.
        /// </summary>
        public void AddProperty(string parentObjectName, string name, object content, bool createSetter)
        {
            PropertyDefinition pd = SOC.Properties.Find(p => p.Name == name);
            if (pd == null)
            {
                pd = new PropertyDefinition(name);
                pd.ParentObjectName = parentObjectName;
                pd.Value = content;
                // A non-null content makes the property constant. A property with null content
                // gets no field value here.
                pd.IsConst = (content != null);
                pd.CreateSetter = createSetter;
                SOC.Properties.Add(pd);

                if (pd.IsConst)
                {
                    // Constant values also go into FieldValues under the prefixed name, so the
                    // script domain's field initializers receive them along with the delegates.
                    SOC.FieldValues.Add(new KeyValuePair<string, object>(Constants.PARSER.CONSTPROPERTYFIELDPREFIX + name, content));
                }
            }
        }

        /// <summary>
        /// Registers a method once per name; duplicates are ignored even when the parent object
        /// differs.
        /// </summary>
        public void AddMethod(string parentObjectName, string name)
        {
            MethodDefinition md = SOC.Methods.Find(m => m.Name == name);

            if (md == null)
            {
                md = new MethodDefinition(name);
                md.ParentObjectName = parentObjectName;
                SOC.Methods.Add(md);
            }
        }

        /// <summary>
        /// Objects of any other type are ignored and leave the current callback in place. The
        /// callback is static, so the last one set applies to every engine.
        /// </summary>
        public void AddErrorCallback(object delegateObject)
        {
            if (delegateObject is ErrorHandler)
            {
                ErrorHandler = (delegateObject as ErrorHandler);
            }
        }

        /// <summary>
        /// Stores the ID used by later runs, aborts and resets, and creates that ID's context with
        /// no base directory.
        /// </summary>
        public void InitializeDomain(uint domainID)
        {
            _domainID = domainID;
            AppDomainContextManager.CreateAppDomainContext(domainID, null);
        }

        public void ProcessScript(string scriptContent, bool isPath)
        {
            ProcessScript(scriptContent, isPath, false);
        }

        /// <summary>
        /// Runs a script given as text or, when isPath is true, read from the file at that path.
        /// </summary>
        public void ProcessScript(string scriptContent, bool isPath, bool includeDebugInformation)
        {
            // Debug information is produced only when AllowDebug permits it. The flag is passed to
            // both the cache lookup and AddToCache.
            includeDebugInformation = includeDebugInformation && AllowDebug;

            try
            {
                string content = isPath ? HelperMethods.ReadTextFromFile(scriptContent) : scriptContent;

                // The lookup is keyed on the script text itself, not on its path.
                Cache.CacheItem item = Cache.GetCachedAssemblyLocation(content, includeDebugInformation);

                if (item != null)
                {
                    // A cache hit has no parser to report which types need field initializers, so
                    // the list is rebuilt from the parent objects of every registered property and
                    // method, each type once. For example, two properties on one parent and a
                    // method on another give two type names.
                    List<string> typesWithInitializer = new List<string>();
                    foreach (PropertyDefinition property in SOC.Properties)
                    {
                        string correctTypeName = HelperMethods.GetCorrectTypeName(property.ParentObjectName);
                        if (!typesWithInitializer.Contains(correctTypeName))
                        {
                            typesWithInitializer.Add(correctTypeName);
                        }
                    }
                    foreach (MethodDefinition method in SOC.Methods)
                    {
                        string correctTypeName = HelperMethods.GetCorrectTypeName(method.ParentObjectName);
                        if (!typesWithInitializer.Contains(correctTypeName))
                        {
                            typesWithInitializer.Add(correctTypeName);
                        }
                    }

                    InvokeScript(item, typesWithInitializer, includeDebugInformation);
                    Logger.WriteLine("Execution finished");
                }
                else
                {
                    Logger.WriteLine("No cached assembly found, creating one");
                    Logger.WriteLine("Start parsing");
                    Parser parser = new Parser(SOC, includeDebugInformation);
                    // The path is passed only when the script came from a file; otherwise null is
                    // passed.
                    bool parseSuccess = parser.Parse(content, isPath ? scriptContent : null);
                    Logger.WriteLine(string.Format("Parsing finished, success: {0}", parseSuccess.ToString()));

                    if (parseSuccess)
                    {
                        Logger.WriteLine("Preparing temp path directory for this session");
                        // A fresh GUID names the cache entry, so each compile gets its own
                        // directory.
                        string uniqueCachePath = HelperMethods.GenerateGUID();
                        string tempDirectory = Cache.PrepareCacheItemPath(uniqueCachePath);

                        // An empty path means the directory could not be prepared, and nothing is
                        // compiled.
                        if (tempDirectory.Length > 0)
                        {
                            Logger.WriteLine("Temp directory created: " + tempDirectory);
                            Compiler compiler = new Compiler(tempDirectory, uniqueCachePath);
                            compiler.IncludeDebugInformation = includeDebugInformation;

                            if (compiler.Compile(parser.CompileUnit, parser.ErrorLineOffset))
                            {
                                Cache.CacheItem cacheItem = new Cache.CacheItem(compiler.CompiledAssemblyPath, parser.CRMObjectAdded, parser.ErrorLineOffset, parser.ReferencedAssemblies, parser.HasSpecifiedReferenceCaching);
                                // The new item is run first and added to the cache only after
                                // InvokeScript returns.
                                InvokeScript(cacheItem, parser.TypesWithInitializer, includeDebugInformation);
                                Cache.AddToCache(content, cacheItem, includeDebugInformation);
                            }
                            else
                            {
                                // A failed compile leaves nothing to cache, so its directory is
                                // removed.
                                Cache.DeleteCachePath(tempDirectory);
                            }

                            Logger.WriteLine("Execution finished");
                        }
                        else
                        {
                            Logger.WriteLine("Temp path directory could not be created");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Logged with debugOnly false, so it is written in release builds too.
                Logger.WriteLine(string.Format("Exception occured while processing script:{0}{1}", Environment.NewLine, ex.ToString()), false);

                // Users see the generic text unless the exception is a UserDisplayableException,
                // whose own message is shown instead.
                string message = LanguageResources.GenericScriptError;

                if (ex is UserDisplayableException)
                {
                    message = ex.Message;
                }

                if (UseErrorCallback && ErrorHandler != null)
                {
                    ErrorHandler("", 0, 0, message);
                }
                else
                {
                    System.Windows.Forms.MessageBox.Show(message, "C# Script", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                }
            }
        }

        public void ResetAppDomain()
        {
            AppDomainContextManager.ResetAppDomainContext(_domainID);
        }

        public void SkipAssemblyCopy(bool skipCopy)
        {
            _skipAssemblyCopy = skipCopy;
        }

        /// <summary>
        /// Builds the Invoker, publishes it for AbortExecution, runs the script and clears the
        /// reference again. When the item does not copy references, no assemblies are expected in
        /// the cache, and the base directory is the cache location instead of the compiled
        /// assembly's folder.
        /// </summary>
        private void InvokeScript(Cache.CacheItem cacheItem, List<string> typesWithInitializer, bool includeDebugInformation)
        {
            lock (_invokerLock)
            {
                _invoker = new Invoker(SOC, cacheItem.CRMObjectAdded);
            }

            _invoker.TypesWithInitializers = typesWithInitializer;
            _invoker.IncludeDebugInformation = includeDebugInformation;

            List<string> assembliesExpectedInCache = cacheItem.CopyReferencesToCache ? cacheItem.ReferencedAssemblies.Select(a => a.OriginalFileLocation).ToList() : new List<string>(0);
            // The resolver is built from this item's references, so each run resolves against its
            // own script's reference list.
            ResolveEventHandler referenceResolver = new ScriptSpecificReferenceResolver(cacheItem.ReferencedAssemblies).ResolveAssemblyHandler;

            string appDomainBaseDirectory = cacheItem.CopyReferencesToCache ? System.IO.Path.GetDirectoryName(cacheItem.AssemblyPath) : Cache.CacheFileLocation;
            Logger.WriteLine("AppDomain base directory was set to: " + appDomainBaseDirectory);

            _invoker.Invoke(cacheItem.AssemblyPath,
                            cacheItem.ErrorLineOffset, 
                            assembliesExpectedInCache, 
                            _domainID, 
                            _skipAssemblyCopy,
                            referenceResolver,
                            appDomainBaseDirectory);

            lock (_invokerLock)
            {
                _invoker = null;
            }
        }

        /// <summary>
        /// Keeps the cache only when saving to disk is enabled and the save succeeds; otherwise the
        /// cache is cleared.
        /// </summary>
        void CurrentDomain_ProcessExit(object sender, EventArgs e)
        {
            if (!Cache.SaveCacheToDisk || !Cache.SaveCache())
            {
                Cache.ClearCache();
            }
        }

        void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            // Written in release builds as well, since debugOnly is false.
            Logger.WriteLine(string.Format("Unhandled Exception occured:{0}{1}", Environment.NewLine, (e.ExceptionObject as Exception).ToString()), false);
        }

        /// <summary>
        /// Resolves assemblies for one script run from that script's reference list, trying three
        /// sources in turn and stopping at the first match.
        /// </summary>
        [Serializable]
        private class ScriptSpecificReferenceResolver
        {
            private readonly List<Cache.ReferencedAssembly> _referenceList;
            public ScriptSpecificReferenceResolver(List<Cache.ReferencedAssembly> referenceList)
            {
                _referenceList = referenceList;
            }

            /// <summary>
            /// Returns null when all three stages fail, which leaves the load failure to the
            /// runtime.
            /// </summary>
            public Assembly ResolveAssemblyHandler(object sender, ResolveEventArgs requiredAssemblyArgs)
            {
                AssemblyName requiredAssembly = new AssemblyName(requiredAssemblyArgs.Name);
                Logger.WriteLine("Trying to resolve assembly: " + requiredAssemblyArgs.Name);

                Assembly resolvedAssembly = null;

                //First check if we have added the required assembly to the cache which is not a requirement (so it may not be found next)
                Cache.ReferencedAssembly knownReference = _referenceList.FirstOrDefault(reference => System.IO.Path.GetFileNameWithoutExtension(reference.OriginalFileLocation) == requiredAssembly.Name);
                if (knownReference != null)
                {
                    Logger.WriteLine("Directly referenced in script, probing the original file location: " + knownReference.OriginalFileLocation);
                    // The reflection-only load reads the file's full name without running its
                    // code; the file is loaded only on an exact match, version included.
                    if (System.IO.File.Exists(knownReference.OriginalFileLocation) && Assembly.ReflectionOnlyLoadFrom(knownReference.OriginalFileLocation).FullName == requiredAssemblyArgs.Name) //check version
                    {
                        resolvedAssembly = Assembly.LoadFile(knownReference.OriginalFileLocation);
                    }
                }

                //If we haven't found a matching assembly, try again with the path of the requesting assembly (which may see the requested assembly)
                if (resolvedAssembly == null && requiredAssemblyArgs.RequestingAssembly != null)
                {
                    // RequestingAssembly can be null, and in that case this stage is skipped.
                    Logger.WriteLine("No direct reference, but requested by: " + requiredAssemblyArgs.RequestingAssembly.GetName().Name + " (" + requiredAssemblyArgs.RequestingAssembly.Location + ")");
                    if (System.IO.File.Exists(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(requiredAssemblyArgs.RequestingAssembly.Location), requiredAssembly.Name + ".dll")))
                    {
                        resolvedAssembly = TryFindAssemblyInDirectory(System.IO.Path.GetDirectoryName(requiredAssemblyArgs.RequestingAssembly.Location), requiredAssembly); //check version here as well
                    }
                }

                //If the requesting assembly does not provide the required assembly we need to search further by searching all referenced assemblies
                if (resolvedAssembly == null && _referenceList.Count > 0)
                {
                    Logger.WriteLine("No direct reference and not found in the directory of the requesting assembly. Searching the directories of all other known references:");
                    foreach (Cache.ReferencedAssembly assemblyReference in _referenceList)
                    {
                        // Each reference's folder is probed in list order, and the first exact
                        // full-name match wins.
                        resolvedAssembly = TryFindAssemblyInDirectory(System.IO.Path.GetDirectoryName(assemblyReference.OriginalFileLocation), requiredAssembly); //check version here as well
                        if (resolvedAssembly != null)
                        {
                            break;
                        }
                    }
                }

                if (resolvedAssembly != null)
                {
                    Logger.WriteLine("Assembly was resolved at: " + resolvedAssembly.Location);
                }
                else
                {
                    Logger.WriteLine("No success, stopped to resolve assembly '" + requiredAssemblyArgs.Name + "'");
                }

                return resolvedAssembly;
            }

            /// <summary>
            /// Probes only Name.dll in the folder and loads it only when its full name equals the
            /// requested one, so a different version there yields null.
            /// </summary>
            private Assembly TryFindAssemblyInDirectory(string directoryPath, AssemblyName requiredAssembly)
            {
                Logger.WriteLine("Probing Direcotry: " + directoryPath);
                string moreLikelyLocation = System.IO.Path.Combine(directoryPath, requiredAssembly.Name + ".dll");
                if (System.IO.File.Exists(moreLikelyLocation))
                {
                    if (Assembly.ReflectionOnlyLoadFrom(moreLikelyLocation).FullName == requiredAssembly.FullName)
                    {
                        return Assembly.LoadFile(moreLikelyLocation);
                    }
                }
                return null;
            }
        }
    }
}
