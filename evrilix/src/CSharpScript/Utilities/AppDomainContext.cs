using System;
using System.Collections.Concurrent;
using System.Reflection;

namespace evrilix.CSharpScript.Utilities
{
    /// <summary>
    /// One script domain, the factory living in it and the proxies made there.
    /// </summary>
    internal sealed class AppDomainContext
    {
        internal AppDomain AppDomainInstance { get; private set; }

        /// <summary>
        /// The folder asked for, null when none was given (the domain then uses the host's).
        /// </summary>
        internal string DomainApplicationBase { get; private set; }

        internal AppDomainProxyFactory Factory { get; private set; }
        internal ConcurrentDictionary<string, ICSharpDomainProxy> AppDomainProxyCollection = new ConcurrentDictionary<string, ICSharpDomainProxy>();
        internal ConcurrentDictionary<string, ICSharpDomainFieldInitializerProxy> FieldInitializerProxyCollection = new ConcurrentDictionary<string, ICSharpDomainFieldInitializerProxy>();

        internal AppDomainContext(string assemblyBaseDirectory)
        {
            DomainApplicationBase = assemblyBaseDirectory;
            AppDomainSetup setup = new AppDomainSetup() { ApplicationBase = assemblyBaseDirectory ?? AppDomain.CurrentDomain.BaseDirectory };
            AppDomainInstance = AppDomain.CreateDomain(Constants.MISC.ENGINEMODULENAME + "_" + Guid.NewGuid().ToString("N"), null, setup);
            // Scripts attach to the host's running objects.
            AppDomainInstance.SetData(evrilix.cRM.COM.ActiveObjects.DomainDataName, evrilix.cRM.COM.ActiveObjects.Table);
            Factory = (AppDomainProxyFactory)AppDomainInstance.CreateInstanceAndUnwrap(typeof(AppDomainProxyFactory).Assembly.FullName, typeof(AppDomainProxyFactory).FullName);
        }
    }

    /// <summary>
    /// Lives in the script domain and creates the script's objects there.
    /// </summary>
    internal sealed class AppDomainProxyFactory : MarshalByRefObject
    {
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public ICSharpDomainProxy CreateInvokeProxy(string assemblyPath, string typeName)
        {
            return (ICSharpDomainProxy)Assembly.LoadFrom(assemblyPath).CreateInstance(typeName);
        }

        public ICSharpDomainFieldInitializerProxy CreateFieldInitializerProxy(string assemblyPath, string typeName)
        {
            return (ICSharpDomainFieldInitializerProxy)Assembly.LoadFrom(assemblyPath).CreateInstance(typeName);
        }
    }
}
