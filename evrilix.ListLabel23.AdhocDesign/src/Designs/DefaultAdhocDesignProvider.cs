/*
 * Keeps design factories keyed by project type and design name joined with a dot, and builds
 * design instances for a given paper size. A shared instance, created lazily, registers the
 * default table and chart designs.
 */
namespace evrilix.ListLabel23.AdhocDesign.Designs
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Threading;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class DefaultAdhocDesignProvider : IAdhocDesignProvider
    {
        /// <summary>
        /// PublicationOnly lets concurrent first calls each build an instance, but every caller
        /// receives the one published first.
        /// </summary>
        private static readonly Lazy<IAdhocDesignProvider> _staticInstance =
            new Lazy<IAdhocDesignProvider>(CreateStaticInstance, LazyThreadSafetyMode.PublicationOnly);

        private readonly Dictionary<string, Func<Size, IAdhocDesign>> _designs;

        public DefaultAdhocDesignProvider()
        {
            _designs = new Dictionary<string, Func<Size, IAdhocDesign>>();
        }

        public void RegisterDesignFactory(string projectType, Func<Size, IAdhocDesign> factory)
        {
            // The factory runs once with a placeholder 100 by 100 size just to read InternalName
            // for the key; Add throws if that key already exists.
            string internalName = factory(new Size(100, 100)).InternalName;
            _designs.Add($"{projectType}.{internalName}", factory);
        }

        public T CreateDesignInstance<T>(string projectType, string designName, Size paperSize)
            where T : IAdhocDesign
        {
            string key = $"{projectType}.{designName}";
            // If nothing at all is registered for the project type, the fallback's First throws
            // InvalidOperationException.
            if (!_designs.TryGetValue(key, out var design))
            {
                // Try to use any design that is registered for this type.
                // Needed because legacy file formats don't have a design for each report.
                design = _designs
                    .First(kv => kv.Key.StartsWith($"{projectType}."))
                    .Value;
            }

            // The cast throws InvalidCastException when the design is not a T.
            return (T)design(paperSize);
        }

        public IEnumerable<string> GetKnownDesigns(string projectTypeCode)
        {
            var keyPrefix = $"{projectTypeCode}.";
            // Returns design names with the project type prefix removed, evaluated lazily against
            // the dictionary's contents at enumeration time.
            return _designs
                .Where(kv => kv.Key.StartsWith(keyPrefix))
                .Select(kv => kv.Key.Substring(keyPrefix.Length));
        }

        internal static IAdhocDesignProvider GetStaticInstance()
        {
            return _staticInstance.Value;
        }

        private static IAdhocDesignProvider CreateStaticInstance()
        {
            var result = new DefaultAdhocDesignProvider();
            result.RegisterDesignFactory(ObjectModel.AdhocProject.PROJECTTYPE_SIMPLETABLE, p => new DefaultTableDesign(p));
            result.RegisterDesignFactory(ObjectModel.AdhocProject.PROJECTTYPE_SIMPLECHART, _ => new DefaultChartDesign());
            return result;
        }
    }
}
