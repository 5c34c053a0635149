/*
 * Keeps the host's repository items and their file content in memory in a concurrent dictionary
 * keyed by internal id, seeded with one empty report under ReportId. Locking always succeeds and
 * does nothing, and lookups by id through the indexer throw for unknown ids.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using evrilix.ListLabel23.Repository;

/// <summary>The host's report repository: items and their content in memory, one empty report to start with.</summary>
public class SampleRepository : IRepository
{
	public const string ReportId = "repository://{6f1d2b7e-0c2a-4d7e-9a51-23a0b5c0e001}";
	public static readonly SampleRepository Instance = new SampleRepository();
	private readonly ConcurrentDictionary<string, Tuple<RepositoryItem, byte[]>> _items = new ConcurrentDictionary<string, Tuple<RepositoryItem, byte[]>>();

	private SampleRepository()
	{
		_items[ReportId] = Tuple.Create(new RepositoryItem(ReportId, "Scans", "LST", DateTime.UtcNow), new byte[0]);
	}

	public bool ContainsItem(string id) { return _items.ContainsKey(id); }
	/// <summary>
	/// Returns a list copy, so callers can enumerate it while items change.
	/// </summary>
	public IEnumerable<RepositoryItem> GetAllItems() { return _items.Values.Select(i => i.Item1).ToList(); }
	public RepositoryItem GetItem(string id) { return _items[id].Item1; }
	/// <summary>
	/// Deleting an unknown id does nothing.
	/// </summary>
	public void DeleteItem(string id) { Tuple<RepositoryItem, byte[]> old; _items.TryRemove(id, out old); }
	public bool LockItem(string id) { return true; }
	public void UnlockItem(string id) { }

	public void LoadItem(string id, Stream destinationStream, CancellationToken cancelToken)
	{
		var data = _items[id].Item2;
		destinationStream.Write(data, 0, data.Length);
	}

	public void CreateOrUpdateItem(RepositoryItem item, string importUserData, Stream sourceStream)
	{
		var data = new MemoryStream();
		sourceStream.CopyTo(data);
		// Keyed by the item's InternalID, an existing entry is replaced with both its metadata and
		// its content; the content is read from the stream's current position to its end.
		_items[item.InternalID] = Tuple.Create(item, data.ToArray());
	}
}
