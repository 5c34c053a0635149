/*
 * Runs one compiled script inside the app-domain context for a domain ID. It copies the expected
 * assemblies, hooks the reference resolver, initializes fields on every listed type, hands host
 * objects to the main class proxy and invokes the entry point. Proxies are stored in the context's
 * collections, keyed by assembly path plus class name. The finally block disposes host object
 * references and removes the domain context. _scriptRunning lets AbortExecution, called through
 * the engine from another thread, tell whether the entry point is executing.
 */
using System;
using System.Collections.Generic;
using evrilix.cRM.COM;
using evrilix.CSharpScript.Utilities;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Created per run by CSharpScriptEngine and dropped after Invoke returns.
    /// </summary>
    [Serializable]
    internal class Invoker
    {
        /// <summary>
        /// When false, the CRM host object is not passed to the script even if it was registered.
        /// </summary>
        private bool _cRMObjectAdded;
        private bool _scriptRunning;
        private ScriptObjectsContainer _soc;
        internal bool IncludeDebugInformation { get; set; }

        /// <summary>
        /// Holds class names without a namespace; each is combined with the parser's namespace to
        /// locate the type.
        /// </summary>
        internal List<string> TypesWithInitializers = new List<string>();

        public Invoker(ScriptObjectsContainer soc, bool cRMObjectAdded)
        {
            Logger.WriteLine("Entering invoker constructor");

            _cRMObjectAdded = cRMObjectAdded;
            IncludeDebugInformation = false;

            _soc = soc;
            Logger.WriteLine("Leaving invoker constructor");
        }

        /// <summary>
        /// If the copy step fails, nothing runs and the context is neither fetched nor removed.
        /// </summary>
        internal void Invoke(string assemblyPath, 
                             int errorLineOffset, 
                             List<string> assembliesExpectedInCache, 
                             uint domainID, 
                             bool skipAssemblyCopy, 
                             ResolveEventHandler referenceResolver,
                             string appDomainBaseDirectory)
        {
            Logger.WriteLine("Copying non-system assemblies to temp dir");

            if (skipAssemblyCopy || HelperMethods.CopyAssembliesToDirectory(assembliesExpectedInCache, appDomainBaseDirectory))
            {
                // The context is fetched with the cache location as its base directory;
                // appDomainBaseDirectory serves only as the copy target above.
                AppDomainContext adc = AppDomainContextManager.GetAppDomainContext(domainID, Cache.CacheFileLocation);

                if (referenceResolver != null)
                {
                    //Register before loading domain assembly to make sure all dependencies are covered
                    adc.AppDomainInstance.AssemblyResolve += referenceResolver;
                }

                try
                {
                    foreach (string className in TypesWithInitializers)
                    {
                        ICSharpDomainFieldInitializerProxy proxy = null;
                        // The key joins the assembly path and the class name, so the same class in
                        // another compiled assembly gets its own proxy.
                        if (!adc.FieldInitializerProxyCollection.ContainsKey(assemblyPath + className))
                        {
                            proxy = adc.Factory.CreateFieldInitializerProxy(assemblyPath, string.Format("{0}.{1}", Constants.PARSER.NAMESPACENAME, className));
                            adc.FieldInitializerProxyCollection.TryAdd(assemblyPath + className, proxy);
                        }
                        else
                        {
                            adc.FieldInitializerProxyCollection.TryGetValue(assemblyPath + className, out proxy);
                        }

                        if (proxy != null)
                        {
                            // Every type receives the full FieldValues list, delegates and
                            // constant properties alike.
                            proxy.InitializeFields(_soc.FieldValues);
                        }

                        Logger.WriteLine(string.Format("Initialized fields for type \"{0}\"", className));
                    }
                }
                catch (Exception ex)
                {
                    // A failure here is only logged; the entry point is still invoked afterwards.
                    string exceptionString = string.Format("Exception: {0}{1}{0}{2}", Environment.NewLine, ex.Message, (ex.InnerException != null ? ex.InnerException.Message : ""));
                    Logger.WriteLine(string.Format("Exception while initializing fields:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, exceptionString));
                }

                ICSharpDomainProxy proxyWrapper = null;

                try
                {
                    if (!adc.AppDomainProxyCollection.ContainsKey(assemblyPath + Constants.PARSER.MAINCLASSNAME))
                    {
                        proxyWrapper = adc.Factory.CreateInvokeProxy(assemblyPath, string.Format("{0}.{1}", Constants.PARSER.NAMESPACENAME, Constants.PARSER.MAINCLASSNAME));
                        adc.AppDomainProxyCollection.TryAdd(assemblyPath + Constants.PARSER.MAINCLASSNAME, proxyWrapper);
                    }
                    else
                    {
                        adc.AppDomainProxyCollection.TryGetValue(assemblyPath + Constants.PARSER.MAINCLASSNAME, out proxyWrapper);
                    }

                    if (proxyWrapper != null)
                    {
                        foreach (HostObjectDefinition hostObject in _soc.HostObjects)
                        {
                            // The CRM object is passed only when the compiled script declared it.
                            if (hostObject.Name == Constants.PARSER.CRMFIELDNAME && !_cRMObjectAdded)
                            {
                                continue;
                            }

                            Logger.WriteLine(string.Format("Initializing host object {0}, Process ID: {1}", hostObject.Name, HostObjectDefinition.ProcessID));
                            proxyWrapper.InitializeHostApplications(hostObject.Name, hostObject.DispatchObject, HostObjectDefinition.ProcessID);
                        }

                        //Init user var should already be handled by parser (SOC checking), so there is no explicit call here

                        string entryPointMethodName = Constants.PARSER.ENTRYPOINTMETHODNAME;
                        Logger.WriteLine(string.Format("Invoking entry point: {0}", entryPointMethodName));

                        _scriptRunning = true;
                        proxyWrapper.Invoke(entryPointMethodName);
                        _scriptRunning = false;

                        Logger.WriteLine(string.Format("Done invoking entry point: {0}", entryPointMethodName));
                    }
                }
                catch (AppDomainUnloadedException ex)
                {
                    // An unloaded domain is logged here and not reported to the user.
                    Logger.WriteLine(string.Format("AppDomainUnloadedException:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, ex.ToString()));
                }
                catch (Exception ex)
                {
                    // One level of wrapping is removed so the script's own exception is reported.
                    Exception exception = ex.InnerException != null ? ex.InnerException : ex;
                    string innerExceptionMessage = exception.ToString();

                    if (IncludeDebugInformation && errorLineOffset != 0)
                    {
                        System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex(@"(?:line|Zeile) (?<linenumber>[0-9]+)");
                        foreach (System.Text.RegularExpressions.Match match in r.Matches(innerExceptionMessage))
                        {
                            int lineNumber = 0;
                            if (Int32.TryParse(match.Groups["linenumber"].Value, out lineNumber) && (lineNumber - errorLineOffset) > 0)
                            {
                                innerExceptionMessage = innerExceptionMessage.Replace(match.ToString(), match.ToString() + " (" + LanguageResources.Line + " " + (lineNumber - errorLineOffset) + " " + LanguageResources.OriginalScript + ")");
                            }
                        }
                    }

                    if (CSharpScriptEngine.UseErrorCallback && CSharpScriptEngine.ErrorHandler != null)
                    {
                        CSharpScriptEngine.ErrorHandler("", 0, 0, innerExceptionMessage);
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show(innerExceptionMessage, string.Format("C# Script - {0}", exception.GetType().Name));
                    }

                    Logger.WriteLine(string.Format("Exception while invoking entry point:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, innerExceptionMessage));
                }
                finally
                {
                    // Disposal runs inside the script domain through the proxy, and only when a
                    // CRM or host application object was registered and a proxy exists.
                    if (_soc.HostObjects.Find(h => h.Name == Constants.PARSER.CRMFIELDNAME || h.Name == Constants.PARSER.HOSTAPPFIELDNAME) != null && proxyWrapper != null)
                    {
                        try
                        {
                            proxyWrapper.Invoke(new InvokeDelegate(() => ObjectRefList.Instance.DisposeAll()));
                        }
                        catch (ObjectRefList.ObjectReferenceListException ex)
                        {
                            Logger.WriteLine(string.Format("Exception while disposing cRM objects:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, ex.ToString()));
                        }
                        catch (AppDomainUnloadedException ex)
                        {
                            Logger.WriteLine(string.Format("Could not dispose cRM objects because AppDomain is already unloaded:{0}{1}{2}", Environment.NewLine, Constants.LOGGER.WHITESPACEINDENT, ex.ToString()));
                        }
                    }

                    // The context is removed after every run, whether it succeeded or failed.
                    AppDomainContextManager.RemoveAppDomainContext(domainID);
                }
            }
        }

        /// <summary>
        /// Does nothing unless the entry point is executing. In that case it removes the domain
        /// context and logs whether the removal worked.
        /// </summary>
        internal void AbortExecution(uint domainID)
        {
            if (_scriptRunning)
            {
                if (AppDomainContextManager.RemoveAppDomainContext(domainID))
                {
                    Logger.WriteLine("AppDomain unloaded early because script was aborted by parent process");
                }
                else
                {
                    Logger.WriteLine("Abortion of script not successful because AppDomain could not be unloaded");
                }
            }
            else
            {
                Logger.WriteLine("No running script to abort");
            }
        }
    }
}
