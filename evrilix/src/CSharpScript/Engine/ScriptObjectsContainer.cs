/*
 * Serializable data holders: the container gathers host objects, properties, methods and field
 * values in lists, and each definition takes only its name in its constructor, with its other
 * fields set afterwards.
 */
using System;
using System.Collections.Generic;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Everything the host registered for the scripts of one engine: host objects, properties,
    /// methods and the values handed to the generated fields.
    /// </summary>
    [Serializable]
    public class ScriptObjectsContainer
    {
        internal List<HostObjectDefinition> HostObjects = new List<HostObjectDefinition>();
        internal List<PropertyDefinition> Properties = new List<PropertyDefinition>();
        internal List<MethodDefinition> Methods = new List<MethodDefinition>();
        /// <summary>
        /// Pairs in a list, not a dictionary: a name may appear more than once, and the pairs stay
        /// in the order they were added.
        /// </summary>
        internal List<KeyValuePair<string, object>> FieldValues = new List<KeyValuePair<string, object>>();
    }

    [Serializable]
    internal class HostObjectDefinition
    {
        /// <summary>
        /// Static, so each application domain holds one value that all definitions share, and it is
        /// left out when a definition is serialized.
        /// </summary>
        internal static uint ProcessID;
        internal string Name;
        internal object DispatchObject;

        internal HostObjectDefinition(string name) { Name = name; }
    }

    [Serializable]
    internal class PropertyDefinition
    {
        internal string Name, ParentObjectName;
        internal object Value;
        internal bool IsConst, CreateSetter;

        internal PropertyDefinition(string name) { Name = name; }
    }

    [Serializable]
    internal class MethodDefinition
    {
        internal string Name, ParentObjectName;

        internal MethodDefinition(string name) { Name = name; }
    }
}
