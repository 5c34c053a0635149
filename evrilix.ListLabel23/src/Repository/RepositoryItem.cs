using System;
using System.Linq;
using System.Text.RegularExpressions;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// USED INTERNALLY. Not supported or documented.
    /// </summary>
    public class RepositoryItem
    {
        const string REGEX_REPOSITORY_ID = @"^repository:\/\/\{[a-z0-9\-]{36}\}$";

        /// <summary>
        /// Maximum supported item type length of the stored BLOBs
        /// </summary>
        public const int MAXIMUM_TYPE_LENGTH = 100;

        public string InternalID { get; set; }
        public string Descriptor { get; set; }
        public string Type { get; set; }
        public DateTime LastModificationUTC { get; set; }
        public bool IsEmpty { get; set; }

        /// <summary>
        ///  Constructs an instance. Initial fields are not set since this constructor expects to write info in the dll.
        /// </summary>
        /// <param name="internalID">Internal ID, eg. Guid.New().ToString();</param>
        /// <param name="descriptor">The item descriptor that is used to identify the item and is provided by ListLabel, eg: [Image] name="Test", type="JPEG", LinkedFileName="" information="", link="", internalKey="18c6a95c-9a7a-45eb-9b83-443c24209992" </param>
        /// <param name="type">Repository item type that is needed to create a BLOB in the target database eg. "ll/project/lst"</param>
        /// <param name="lastModificationUTC">defines the resource UTC time stamp as retrieved from DateTime.UtcNow</param>
        public RepositoryItem(string internalID, string descriptor, string type, DateTime lastModificationUTC)
        {
            InternalID = internalID;
            Descriptor = descriptor;
            Type = type;
            LastModificationUTC = lastModificationUTC;
        }

        /// <summary>
        /// Checks whether the given string is a valid ID that may be used for an item
        /// </summary>
        public static bool IsValidItemId(string repoId)
        {
            // Null or empty is rejected before the regex is applied.
            if (string.IsNullOrEmpty(repoId))
                return false;

            return Regex.IsMatch(repoId, REGEX_REPOSITORY_ID, RegexOptions.IgnoreCase);
        }


        /// <summary>
        /// Extracts the "display name" of the repository item
        /// </summary>
        public string ExtractDisplayName(int lcid = 0)
        {
            string uiName = RepositoryItemDescriptor.LoadFromDescriptorString(Descriptor).GetUIName(lcid);
            // An empty display name is turned into null, so callers only need to check for null.
            if(uiName != null && uiName.Length == 0)
            {
                uiName = null;
            }
            return uiName;
        }

    }
}
