using System;

namespace evrilix.ListLabel23
{
    /// <summary>
    /// Event arguments for the SetOptionString event.
    /// </summary>
    public class SetOptionStringEventArgs : EventArgs
    {
        /// <summary>
        /// Creates a new SetOptionStringEventArgs instance.
        /// </summary>
        /// <param name="option">The option.</param>
        /// <param name="text">The text.</param>
        /// <remarks>Normally, you should not instantiate this class yourself; it is
        /// used by the underlying classes.</remarks>
        public SetOptionStringEventArgs(String option, String text)
        {
            Option = option;
            Text = text;
        }

        /// <summary>
        /// Gets the option.
        /// </summary>
        /// <value>The option' name.</value>
        public string Option { get; set; }

        /// <summary>
        /// Gets or sets the text of the <see cref="evrilix.ListLabel23.DesignerObject"/>.
        /// </summary>
        /// <value>The text.</value>
        public string Text { get; set; }
    }
}
