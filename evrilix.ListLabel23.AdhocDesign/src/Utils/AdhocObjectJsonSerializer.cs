namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Linq;
    using evrilix.ListLabel23.AdhocDesign.ObjectModel;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Serialization;

    /// <summary>
    /// Encodes and decodes the ad-hoc object model as JSON. Derived types carry a "$type" with their
    /// short name; only the object model's types and those added through AddSerializableTypes are
    /// accepted when decoding.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public sealed class AdhocObjectJsonSerializer
    {
        private readonly AdhocTypeBinder _binder = new AdhocTypeBinder();
        private readonly JsonSerializerSettings _settings;

        private AdhocObjectJsonSerializer()
        {
            _binder.AddTypes(typeof(AdhocProject).Assembly.GetTypes().Where(t => t.Namespace == typeof(AdhocProject).Namespace));
            _settings = new JsonSerializerSettings { TypeNameHandling = TypeNameHandling.Auto, SerializationBinder = _binder };
        }

        public static AdhocObjectJsonSerializer Instance { get; } = new AdhocObjectJsonSerializer();

        public void AddSerializableTypes(IEnumerable<Type> types)
        {
            _binder.AddTypes(types);
        }

        public string EncodeJson(object value)
        {
            // Declared as object, so the root carries its type as well.
            return JsonConvert.SerializeObject(value, typeof(object), _settings);
        }

        public T DecodeJson<T>(string json)
        {
            return JsonConvert.DeserializeObject<T>(json, _settings);
        }

        /// <summary>
        /// Maps types to their short names and back, refusing names it does not know.
        /// </summary>
        private sealed class AdhocTypeBinder : ISerializationBinder
        {
            private readonly ConcurrentDictionary<string, Type> _types = new ConcurrentDictionary<string, Type>();

            public void AddTypes(IEnumerable<Type> types)
            {
                foreach (var t in types)
                {
                    _types[t.Name] = t;
                }
            }

            public Type BindToType(string assemblyName, string typeName)
            {
                return _types.TryGetValue(typeName, out var t) ? t : throw new JsonSerializationException("Type not allowed: " + typeName);
            }

            public void BindToName(Type serializedType, out string assemblyName, out string typeName)
            {
                assemblyName = null;
                typeName = serializedType.Name;
            }
        }
    }
}
