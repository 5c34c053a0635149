namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System;
    using System.ComponentModel;
    using System.Linq;

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class Validation
    {
        /// <summary>
        /// Replaces each character that may not stand in an identifier by '_', e.g. "Order Date" gives
        /// "Order_Date"; dots between table and column stay.
        /// </summary>
        public static string EscapeIdentifier(string identifier)
        {
            return identifier == null ? null : new string(identifier.Select(c => char.IsLetterOrDigit(c) || c == '_' || c == '.' ? c : '_').ToArray());
        }

        /// <exception cref="ArgumentException">if <paramref name="id"/> is no GUID.</exception>
        public static void EnsureValidGuid(string id)
        {
            if (!Guid.TryParse(id, out _))
            {
                throw new ArgumentException("The specified id is invalid.", "id");
            }
        }
    }
}
