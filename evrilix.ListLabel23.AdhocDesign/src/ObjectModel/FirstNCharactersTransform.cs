namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System;
    using System.ComponentModel;

    /// <summary>
    /// Transforms the text of a field to display only the first <see cref="CharCount"/> characters of the input.
    /// </summary>
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class FirstNCharactersTransform : ValueTransformingFormula
    {
        /// <summary>
        /// Gets or sets the character count which should be displayed.
        /// </summary>
        /// <value>
        /// The character count which should be displayed.
        /// </value>
        public int CharCount { get; set; }

        /// <inheritdoc/>
        public override string TransformValue(string input)
        {
            // The input is inserted as is, so it must already be a valid expression; a CharCount
            // of 5 on Name gives "Left$(Name, 5)".
            return String.Format("Left$({0}, {1})", input, this.CharCount);
        }
    }
}
