/*
 * Holds repository items in a dictionary keyed by InternalID, each entry pairing the item's
 * metadata with its content bytes. LoadItem writes the stored bytes into the caller's stream. An
 * unknown ID makes the dictionary indexer throw KeyNotFoundException.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using evrilix.ListLabel23.Repository;

namespace ListLabel
{
    /// <summary>A repository held in memory, as a host hands one to the wrapper or a designer session.</summary>
    internal sealed class MemoryRepository : IRepository
    {
        public readonly Dictionary<string, Tuple<RepositoryItem, byte[]>> Items = new Dictionary<string, Tuple<RepositoryItem, byte[]>>();
        public bool ContainsItem(string id) => Items.ContainsKey(id);
        public void LoadItem(string id, Stream destination, CancellationToken cancel) => destination.Write(Items[id].Item2, 0, Items[id].Item2.Length);
        public IEnumerable<RepositoryItem> GetAllItems() => Items.Values.Select(i => i.Item1);
        public RepositoryItem GetItem(string id) => Items[id].Item1;
        public void DeleteItem(string id) => Items.Remove(id);
        /// <summary>
        /// Locking always succeeds and unlocking does nothing, so no item is ever held against
        /// another caller.
        /// </summary>
        public bool LockItem(string id) => true;
        public void UnlockItem(string id) { }

        /// <summary>
        /// A null source stores an empty byte array, and an existing ID is overwritten.
        /// </summary>
        public void CreateOrUpdateItem(RepositoryItem item, string importUserData, Stream source)
        {
            var content = new MemoryStream();
            source?.CopyTo(content);
            Items[item.InternalID] = Tuple.Create(item, content.ToArray());
        }
    }
}
