/*
 * Stores display names per locale id. The outer dictionary is keyed by LCID, and each value maps
 * an original name to its display name; that inner mapping is created the first time a name is
 * added for that LCID. The two-argument Add files names under LCID 0.
 */
namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.Collections.Generic;
    using System.ComponentModel;

    using evrilix.ListLabel23.AdhocDesign.Utils;

    /// <summary>
    /// A serializable <see cref="Dictionary{TKey,TValue}"/>-based implementation  of the <see cref="ITranslationList"/> interface.
    /// </summary>
    /// <seealso cref="ITranslationList" />
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SerializableTranslationList : Dictionary<int, SerializableStringMapping>, ITranslationList
    {
        /// <inheritdoc/>
        public bool UseEscapedKeys { get; set; }

        /// <inheritdoc/>
        void ITranslationList.Add(string originalName, string displayName)
        {
            ((ITranslationList)this).Add(originalName, displayName, 0);
        }

        /// <inheritdoc/>
        void ITranslationList.Add(string originalName, string displayName, int lcid)
        {
            // Escaping happens before the mapping is looked up, so the stored key is the escaped
            // name, not the one passed in.
            if (UseEscapedKeys)
            {
                originalName = Validation.EscapeIdentifier(originalName);
            }

            SerializableStringMapping localizedNames;
            if (!this.TryGetValue(lcid, out localizedNames))
            {
                localizedNames = new SerializableStringMapping();
                this.Add(lcid, localizedNames);
            }

            // Dictionary.Add throws ArgumentException if the same original name was already added
            // for this LCID, so a duplicate is rejected rather than overwritten.
            localizedNames.Add(originalName, displayName);
        }
    }
}
