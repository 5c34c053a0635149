namespace evrilix.ListLabel23.DataProviders
{
    /// <summary>
    /// Indicates the type of a <see cref="DataProviderField"/>.
    /// </summary>
    /// <seealso cref="DataProviderField.FieldType"/>
    [System.AttributeUsage(System.AttributeTargets.Property, AllowMultiple = false)]
    public sealed class FieldType : System.Attribute
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FieldType"/> class.
        /// </summary>
        /// <param name="fieldType">Type of the field. Use an existing value of the <see cref="LlFieldType" /> enum or one of the constants in the <see cref="LlValueType" /> class.</param>
        public FieldType(LlFieldType fieldType)
        {
            // The private setter leaves this constructor as the only place the type is set, so the
            // value read by reflection is always the one given in the attribute declaration.
            LlFieldType = fieldType;
        }

        /// <summary>
        /// Gets or sets the type of the field.
        /// </summary>
        public LlFieldType LlFieldType { get; private set; }
    }
}
