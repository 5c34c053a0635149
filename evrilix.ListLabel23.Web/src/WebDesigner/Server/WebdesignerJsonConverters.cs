/*
 * Provides two Json.NET converters and a cached type lookup. WebDesignerTypeNameJsonConverter
 * writes a Type as a numeric SupportedType code, or as its assembly-qualified name for types
 * outside the fixed list. Its ReadJson reverses this, resolving names through BuildManager and
 * falling back to String. TryFindType separately searches the loaded assemblies for a type by name
 * and caches the result. WebDesignerSpecialValueJsonConverter writes IPAddress and
 * Microsoft.SqlServer.Types values as plain strings, and parses IPAddress back from its string
 * form.
 */
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System;
using System.Collections.Generic;
using System.Net;

namespace evrilix.ListLabel23.Web.WebDesigner.Server
{
    /// <summary>
    /// Converter for custom types
    /// </summary>
    class WebDesignerTypeNameJsonConverter : JsonConverter
    {
        /// <summary>
        /// Shared by all threads through TryFindType, which locks on it. Misses are cached as null
        /// too.
        /// </summary>
        static Dictionary<string, Type> typeCache = new Dictionary<string, Type>();

        /// <summary>
        /// Defines for which types this converter is responsible.
        /// </summary>
        /// <param name="objectType"></param>
        /// <returns></returns>
        public override bool CanConvert(Type objectType)
        {
            // Json.NET selects this converter automatically only for KeyValuePair<string, int>,
            // although ReadJson and WriteJson work with Type values.
            return objectType == typeof(KeyValuePair<string, int>);
        }

        /// <summary>
        /// Read type name
        /// </summary>
        /// <param name="reader"></param>
        /// <param name="objectType"></param>
        /// <param name="existingValue"></param>
        /// <param name="serializer"></param>
        /// <returns>Deserialized Object Type</returns>
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // The current token is expected to be either a numeric SupportedType code or a type
            // name string written by WriteJson.
            object rawTypeName = reader.Value;
            SupportedType supportedType;
            try
            {
                // A numeric token or numeric string becomes the code. A non-numeric string, such
                // as an assembly-qualified name, throws FormatException and is treated as Unknown.
                supportedType = (SupportedType)Convert.ToInt32(rawTypeName);
            }
            catch (FormatException)
            {
                supportedType = SupportedType.Unknown;
            }
            Type obj = null;
            // Each known code maps to exactly one framework type by name, the same pairs that
            // WriteJson uses in reverse.
            switch (supportedType)
            {
                case SupportedType.StringType:
                    obj = Type.GetType("System.String");
                    break;
                case SupportedType.Int16Type:
                    obj = Type.GetType("System.Int16");
                    break;
                case SupportedType.Int32Type:
                    obj = Type.GetType("System.Int32");
                    break;
                case SupportedType.Int64Type:
                    obj = Type.GetType("System.Int64");
                    break;
                case SupportedType.DoubleType:
                    obj = Type.GetType("System.Double");
                    break;
                case SupportedType.DateTimeType:
                    obj = Type.GetType("System.DateTime");
                    break;
                case SupportedType.ByteArrayType:
                    obj = Type.GetType("System.Byte[]");
                    break;
                case SupportedType.BooleanType:
                    obj = Type.GetType("System.Boolean");
                    break;
                case SupportedType.DecimalType:
                    obj = Type.GetType("System.Decimal");
                    break;
                case SupportedType.GuidType:
                    obj = Type.GetType("System.Guid");
                    break;
                case SupportedType.ByteType:
                    obj = Type.GetType("System.Byte");
                    break;
                case SupportedType.SingleType:
                    obj = Type.GetType("System.Single");
                    break;
                case SupportedType.TimeSpan:
                    obj = Type.GetType("System.TimeSpan");
                    break;
                case SupportedType.IPAddress:
                    obj = Type.GetType("System.Net.IPAddress");
                    break;
                case SupportedType.Unknown:
                    // Unknown means the token held a type name. BuildManager.GetType with
                    // throwOnError false returns null when nothing matches, and an HttpException
                    // falls back to String.
                    try
                    {
                        //try to resolve custom type
                        obj = System.Web.Compilation.BuildManager.GetType(rawTypeName.ToString(), false);
                    }
                    catch (System.Web.HttpException)
                    {
                        //unknown type
                        obj = Type.GetType("System.String");
                    }
                    break;
                default:
                    // A numeric code not handled above becomes String rather than failing.
                    obj = Type.GetType("System.String");
                    break;
            }
            return obj;
        }

        /// <summary>
        /// Searches the loaded assemblies in AppDomain order and keeps the first match. The whole
        /// lookup runs under the lock, so concurrent callers share one cached result per name.
        /// </summary>
        public static bool TryFindType(string typeName, out Type t)
        {
            lock (typeCache)
            {
                if (!typeCache.TryGetValue(typeName, out t))
                {
                    t = null;
                    foreach (System.Reflection.Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                    {
                        t = a.GetType(typeName);
                        if (t != null)
                            break;
                    }
                    // The result is stored even when it is null, so later calls for the same name
                    // return false from the cache without scanning again, even if a matching
                    // assembly is loaded afterwards.
                    typeCache[typeName] = t;
                }
            }
            return t != null;
        }

        /// <summary>
        /// Write type name
        /// </summary>
        /// <param name="writer"></param>
        /// <param name="value"></param>
        /// <param name="serializer"></param>
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // value is expected to be a Type, whose ToString gives its full name. For example,
            // typeof(int) gives System.Int32, which is written as the Int32Type code.
            switch (value.ToString())
            {
                case "System.String":
                    writer.WriteValue((int)SupportedType.StringType);
                    break;
                case "System.Int16":
                    writer.WriteValue((int)SupportedType.Int16Type);
                    break;
                case "System.Int32":
                    writer.WriteValue((int)SupportedType.Int32Type);
                    break;
                case "System.Int64":
                    writer.WriteValue((int)SupportedType.Int64Type);
                    break;
                case "System.Double":
                    writer.WriteValue((int)SupportedType.DoubleType);
                    break;
                case "System.DateTime":
                    writer.WriteValue((int)SupportedType.DateTimeType);
                    break;
                case "System.Byte[]":
                    writer.WriteValue((int)SupportedType.ByteArrayType);
                    break;
                case "System.Boolean":
                    writer.WriteValue((int)SupportedType.BooleanType);
                    break;
                case "System.Decimal":
                    writer.WriteValue((int)SupportedType.DecimalType);
                    break;
                case "System.Guid":
                    writer.WriteValue((int)SupportedType.GuidType);
                    break;
                case "System.Byte":
                    writer.WriteValue((int)SupportedType.ByteType);
                    break;
                case "System.Single":
                    writer.WriteValue((int)SupportedType.SingleType);
                    break;
                case "System.TimeSpan":
                    writer.WriteValue((int)SupportedType.TimeSpan);
                    break;
                case "System.Net.IPAddress":
                    writer.WriteValue((int)SupportedType.IPAddress);
                    break;
                default: // Unknown / custom type
                    // Types from the Microsoft.SqlServer.Types namespace are written as the String
                    // code, so ReadJson later yields System.String for them.
                    if (value.ToString().StartsWith("Microsoft.SqlServer.Types."))
                    {
                        writer.WriteValue((int)SupportedType.StringType);
                    }
                    else
                    {
                        // Any other type is written as its assembly-qualified name. On reading,
                        // Convert.ToInt32 fails on that text, so ReadJson takes the Unknown branch
                        // and resolves the name through BuildManager.
                        writer.WriteValue((value as Type).AssemblyQualifiedName.ToString());
                    }
                    break;
            }
            writer.Flush();
        }
    }

    /// <summary>
    /// Special serialization handling
    /// </summary>
    class WebDesignerSpecialValueJsonConverter : JsonConverter
    {
        /// <summary>
        /// This converter only handles IPAddresses until now; everything else is left to the other (default) serializer.
        /// </summary>
        public override bool CanConvert(Type objectType)
        {
            // Only IPAddress is selected automatically. The SQL Server branch in WriteJson is
            // reached only if the serializer calls this converter for such a value.
            if (objectType == typeof(IPAddress))
                return true;

            return false;
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // IPAddress is read from the token's text and parsed with IPAddress.Parse, so the JSON
            // must hold a valid address string. Any other type is handed back to the serializer.
            if (objectType == typeof(IPAddress))
                return IPAddress.Parse(Newtonsoft.Json.Linq.JToken.Load(reader).ToString());
            else
                return serializer.Deserialize(reader);
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // Serializing of IPAddresses or SQL Server Types as a string...
            string valueTypeName = value.GetType().FullName;
            // Types are matched by full name, so SQL Server types are recognised without
            // referencing their assembly. The value is written as its ToString text, which is the
            // form ReadJson parses for IPAddress.
            if  (valueTypeName == typeof(IPAddress).FullName || valueTypeName.StartsWith("Microsoft.SqlServer.Types."))
                JToken.FromObject(value.ToString()).WriteTo(writer);
            else
                serializer.Serialize(writer, value);
        }
    }
}
