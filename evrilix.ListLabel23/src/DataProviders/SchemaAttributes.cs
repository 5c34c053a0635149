namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Controls the schema generation for <see cref="DataProviderSchema.CreateFromList{T}"/>
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Class, AllowMultiple = false)]
    public sealed class SchemaRowUsageModeAttribute : System.Attribute
    {
        /// <summary>
        /// Gets or sets how the respective object type should be handled when generating schemas for multiple tables with <see cref="DataProviderSchema.CreateFromObjectGraph"/>.
        /// </summary>
        public SchemaRowUsageMode SchemaRowUsageMode { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="SchemaRowUsageModeAttribute"/> class.
        /// </summary>
        /// <param name="schemaRowUsageMode">How the respective object type should be handled when generating schemas for multiple tables with <see cref="DataProviderSchema.CreateFromObjectGraph"/>.</param>
        public SchemaRowUsageModeAttribute(SchemaRowUsageMode schemaRowUsageMode)
        {
            // AllowMultiple is false, so a class carries at most one mode; the public setter also
            // lets it be given as a named argument, overriding this value.
            SchemaRowUsageMode = schemaRowUsageMode;
        }
    }

    /// <summary>
    /// Defines if a data provider is referentially transparent, which implies that <see cref="DataProviderBase.EnumerateRows" />
    /// may be called once per row if the data source is accessed concurrently.
    /// </summary>
    /// <remarks>
    /// See documentation for the the <see cref="DataProviderThreadSafeness"/> enumeration for details.
    /// </remarks>
    [System.AttributeUsage(System.AttributeTargets.Class, AllowMultiple = false)]
    public sealed class DataProviderThreadSafenessAttribute : System.Attribute
    {
        /// <summary>
        /// Gets or sets the <see cref="DataProviderThreadSafeness" /> mode of a <see cref="DataProviderBase" />.
        /// </summary>
        public DataProviderThreadSafeness DataProviderThreadSafeness { get; set; }

    }

    /// <summary>
    /// EXPERIMENTAL (EMPTY)
    /// </summary>
    [System.AttributeUsage(System.AttributeTargets.Class, AllowMultiple = false)]
    public sealed class TableSetUsedIdentifierDelayedModeAttribute : System.Attribute
    {
    }
}
