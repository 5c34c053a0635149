namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    /// <summary>
    /// Base class for value-transforming formulas
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public abstract class ValueTransformingFormula
    {       
        /// <summary>
        /// Initializes a new instance of the <see cref="ValueTransformingFormula"/> class.
        /// </summary>
        protected ValueTransformingFormula()
        {
        }

        /// <summary>
        /// Transforms the value by wrapping the specified <paramref name="input"/> in the transformation formula.
        /// </summary>        
        /// <param name="input">the input.</param>
        /// <returns>the transformed input in syntax of the expression language of the reporting engine.</returns>
        public abstract string TransformValue(string input);
    }
}
