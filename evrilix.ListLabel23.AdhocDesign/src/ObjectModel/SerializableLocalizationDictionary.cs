/*
 * Holds five translation lists, one for each kind of name. Each is its own
 * SerializableTranslationList. Tables and Identifiers escape their keys as names are added, and
 * Relations, SortOrders and StaticTexts store keys exactly as given.
 */
namespace evrilix.ListLabel23.AdhocDesign.ObjectModel
{
    using System.ComponentModel;

    using Newtonsoft.Json;

    /// <summary>
    /// A serializable implementation of the <see cref="ILocalizationDictionary"/> interface.
    /// </summary>
    /// <seealso cref="ILocalizationDictionary" />
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SerializableLocalizationDictionary : ILocalizationDictionary
    {
        /// <summary>
        /// Keys added here pass through Validation.EscapeIdentifier before they are stored.
        /// </summary>
        public ITranslationList Tables { get; private set; } = new SerializableTranslationList() { UseEscapedKeys = true };

        public ITranslationList Identifiers { get; private set; } = new SerializableTranslationList() { UseEscapedKeys = true };

        public ITranslationList Relations { get; private set; } = new SerializableTranslationList() { UseEscapedKeys = false };

        public ITranslationList SortOrders { get; private set; } = new SerializableTranslationList() { UseEscapedKeys = false };

        /// <summary>
        /// JsonIgnore drops StaticTexts when this dictionary is serialized with Newtonsoft.Json, so
        /// only the other four lists appear in the JSON.
        /// </summary>
        [JsonIgnore]
        public ITranslationList StaticTexts { get; private set; } = new SerializableTranslationList() { UseEscapedKeys = false };
    }
}
