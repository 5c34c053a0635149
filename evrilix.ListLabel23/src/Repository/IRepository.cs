/*
 * Declares the contract for a store of repository items keyed by string id: checking, listing,
 * fetching, deleting, creating or updating from a stream, loading into a caller's stream with
 * cancellation, and locking.
 */
using System.Collections.Generic;
using System.IO;
using System.Threading;
using evrilix.ListLabel23;

namespace evrilix.ListLabel23.Repository
{
    public interface IRepository
    {
        bool ContainsItem(string id);
        void LoadItem(string id, Stream destinationStream, CancellationToken cancelToken);
        IEnumerable<RepositoryItem> GetAllItems();
        RepositoryItem GetItem(string id);
        void DeleteItem(string id);
        void CreateOrUpdateItem(RepositoryItem item, string importUserData, Stream sourceStream);
        bool LockItem(string id);
        void UnlockItem(string id);
    }
}
