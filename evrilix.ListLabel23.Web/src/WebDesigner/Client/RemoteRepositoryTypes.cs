/*
 * Defines the item, options and message types that the remote repository client serializes to and
 * from the server as JSON.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using evrilix.ListLabel23.Repository;

namespace evrilix.ListLabel23.Web.WebDesigner.Client
{
    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class WebdesignerRepositoryItem : RepositoryItem
    {
        /// <summary>
        /// Copies the fields of any RepositoryItem, including IsEmpty, so the result can be stored
        /// in a RemoteRepositoryBase&lt;WebdesignerRepositoryItem&gt; cache.
        /// </summary>
        public WebdesignerRepositoryItem(RepositoryItem originalItem)
            : base(originalItem.InternalID, originalItem.Descriptor, originalItem.Type, originalItem.LastModificationUTC)
        {
            IsEmpty = originalItem.IsEmpty;
        }

        public WebdesignerRepositoryItem(string internalID, string descriptor, string type, DateTime lastModificationUTC)
            : base(internalID, descriptor, type, lastModificationUTC)
        {
        }

        /// <summary>
        /// This parameterless constructor leaves every field null or at its minimum, which lets
        /// Json.NET create items when it reads the server's item list.
        /// </summary>
        public WebdesignerRepositoryItem()
            :base(null, null, null, DateTime.MinValue)
        {
        }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class WebDesignerRemoteRepositoryOptions
    {
        /// <summary>
        /// DeleteItemUrl, LoadItemContentUrl and SetLockStateUrl contain {{repoItemID}}, which
        /// RemoteRepositoryBase replaces with the encoded id; GetItemListUrl and
        /// StoreItemContentUrl are used as given.
        /// </summary>
        public string GetItemListUrl { get; set; }
        public string DeleteItemUrl { get; set; }
        public string LoadItemContentUrl { get; set; }
        public string StoreItemContentUrl { get; set; }
        public string GetItemMetadataUrl { get; set; }
        public string SetLockStateUrl { get; set; }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class StoreRepoItemItemArgs
    {
        /// <summary>
        /// The annotations state constraints for validation; RemoteRepositoryBase only serializes
        /// this object, and Json.NET writes Payload as a base64 string.
        /// </summary>
        [Required, RepositoryIdFormatAttribute]
        public string InternalID { get; set; }
        [Required]
        public string Descriptor { get; set; }
        [Required, StringLength(100)]
        public string Type { get; set; }
        public DateTime LastModificationUTC { get; set; }
        public byte[] Payload { get; set; }
    }

    [Browsable(false)]
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class SetLockStateParameters
    {
        /// <summary>
        /// The client sends this to request a lock or an unlock, and reads WasLocked from the
        /// server's reply in the same shape.
        /// </summary>
        public bool AquireLock { get; set; }

        public bool WasLocked { get; set; }
    }
}
