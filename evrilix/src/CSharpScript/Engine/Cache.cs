/*
 * Keeps a most-recently-used list of compiled script assemblies, keyed by script text with debug
 * builds under a separate key, and stores it with BinaryFormatter in a file under
 * CacheFileLocation. Items loads that file lazily, once per location. A lookup drops an item whose
 * assembly is missing or whose referenced assemblies changed, and moves a valid hit to the end.
 * Adding appends and evicts from the front, deleting each evicted item's folder; every method that
 * touches the list holds _lock, and the list is written to disk only by SaveCache.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using evrilix.CSharpScript.Utilities;

namespace evrilix.CSharpScript.Engine
{
    /// <summary>
    /// Compiled scripts keyed by their text, oldest first; at most CacheSize items are kept, and
    /// the list is read from and saved to CacheFileLocation.
    /// </summary>
    public static class Cache
    {
        /// <summary>
        /// Records a referenced assembly's path and its last write time when the script was
        /// compiled; a later lookup compares the file's current time with it.
        /// </summary>
        [Serializable]
        public class ReferencedAssembly
        {
            public string OriginalFileLocation;
            public DateTime LastWriteTimeUtc;

            public ReferencedAssembly(string originalFileLocation, DateTime lastWriteTimeUtc)
            {
                OriginalFileLocation = originalFileLocation;
                LastWriteTimeUtc = lastWriteTimeUtc;
            }
        }

        /// <summary>
        /// BinaryFormatter records the full names of this type and of ReferencedAssembly, so
        /// renaming or moving either makes an existing cache file fail to read, and the cache then
        /// starts empty.
        /// </summary>
        [Serializable]
        public class CacheItem
        {
            public string AssemblyPath;
            public bool CRMObjectAdded;
            public int ErrorLineOffset;
            public List<ReferencedAssembly> ReferencedAssemblies;
            public bool CopyReferencesToCache;

            public CacheItem(string assemblyPath, bool cRMObjectAdded, int errorLineOffset, List<ReferencedAssembly> referencedAssemblies, bool copyReferencesToCache)
            {
                AssemblyPath = assemblyPath;
                CRMObjectAdded = cRMObjectAdded;
                ErrorLineOffset = errorLineOffset;
                ReferencedAssemblies = referencedAssemblies;
                CopyReferencesToCache = copyReferencesToCache;
            }
        }

        private static readonly object _lock = new object();
        /// <summary>
        /// Ordered oldest first: index 0 is evicted next, and a hit or a new item goes to the end.
        /// </summary>
        private static List<KeyValuePair<string, CacheItem>> _items;
        /// <summary>
        /// The location the list was last loaded for; it is null at start, so the first access to
        /// Items reads the file.
        /// </summary>
        private static string _loadedFrom;

        public static string CacheFileLocation { get; set; } = Path.Combine(Path.GetTempPath(), Constants.CACHE.DEFAULTCACHENAME);
        public static int CacheSize { get; set; } = Constants.CACHE.DEFAULTCACHEDITEMS;
        public static bool SaveCacheToDisk { get; set; } = true;

        private static string CacheFile { get { return Path.Combine(CacheFileLocation, Constants.CSHARPSCRIPTENGINE.CACHEFILENAME); } }

        /// <summary>
        /// The saved list is read once per cache location.
        /// </summary>
        private static List<KeyValuePair<string, CacheItem>> Items
        {
            get
            {
                // When CacheFileLocation changes, the list in memory is replaced by the one saved
                // at the new place; the old list is not saved first.
                if (_loadedFrom != CacheFileLocation)
                {
                    _loadedFrom = CacheFileLocation;
                    // Assigned before the read, so a missing or unreadable file leaves an empty
                    // list. Because _loadedFrom is already set, a failed read is not retried for
                    // this location.
                    _items = new List<KeyValuePair<string, CacheItem>>();
                    try
                    {
                        if (File.Exists(CacheFile))
                        {
                            using (FileStream fs = File.OpenRead(CacheFile))
                            {
                                _items = (List<KeyValuePair<string, CacheItem>>)new BinaryFormatter().Deserialize(fs);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        Logger.WriteLine("Cache file could not be read: " + ex.Message, false);
                    }
                }
                return _items;
            }
        }

        private static string Key(string content, bool includeDebugInformation)
        {
            // A debug build gets its own key, so content "x" with and without debug information
            // makes two entries.
            return includeDebugInformation ? content + Constants.CACHE.DEBUGSCRIPTPOSTFIX : content;
        }

        /// <summary>
        /// An item whose assembly is gone or whose references were rebuilt since is dropped. A hit
        /// becomes the newest item.
        /// </summary>
        public static CacheItem GetCachedAssemblyLocation(string content, bool includeDebugInformation)
        {
            lock (_lock)
            {
                string key = Key(content, includeDebugInformation);
                int index = Items.FindIndex(i => i.Key == key);
                if (index < 0)
                {
                    return null;
                }
                KeyValuePair<string, CacheItem> entry = Items[index];
                // Taken out before it is checked, so a stale entry is gone either way. A good one
                // is re-added at the end: [A, B, C] with a hit on A becomes [B, C, A].
                Items.RemoveAt(index);
                // Any referenced assembly whose current write time differs from the recorded one,
                // earlier or later, invalidates the item.
                if (!File.Exists(entry.Value.AssemblyPath) || entry.Value.ReferencedAssemblies.Exists(r => File.GetLastWriteTimeUtc(r.OriginalFileLocation) != r.LastWriteTimeUtc))
                {
                    DeleteCachePath(Path.GetDirectoryName(entry.Value.AssemblyPath));
                    return null;
                }
                Items.Add(entry);
                return entry.Value;
            }
        }

        public static void AddToCache(string content, CacheItem item, bool includeDebugInformation)
        {
            lock (_lock)
            {
                string key = Key(content, includeDebugInformation);
                Items.RemoveAll(i => i.Key == key);
                Items.Add(new KeyValuePair<string, CacheItem>(key, item));
                // Evicts from the front until the count fits: with CacheSize 2, adding C to [A, B]
                // gives [A, B, C], deletes A's folder and leaves [B, C]. Math.Max makes a negative
                // size act as 0, which evicts every item, the new one included.
                while (Items.Count > Math.Max(CacheSize, 0))
                {
                    DeleteCachePath(Path.GetDirectoryName(Items[0].Value.AssemblyPath));
                    Items.RemoveAt(0);
                }
            }
        }

        /// <summary>
        /// Returns the new folder, or an empty string when it cannot be made.
        /// </summary>
        public static string PrepareCacheItemPath(string uniqueName)
        {
            try
            {
                return Directory.CreateDirectory(Path.Combine(CacheFileLocation, Constants.CSHARPSCRIPTENGINE.TEMPFOLDERPREFIX + uniqueName)).FullName;
            }
            catch (Exception ex)
            {
                Logger.WriteLine("Cache folder could not be created: " + ex.Message, false);
                // Callers get an empty string instead of an exception and must check for it.
                return string.Empty;
            }
        }

        public static void DeleteCachePath(string path)
        {
            try
            {
                // Deletes recursively; a failure is only logged, so eviction and clearing carry
                // on.
                Directory.Delete(path, true);
            }
            catch (Exception ex)
            {
                Logger.WriteLine("Cache folder could not be deleted: " + ex.Message, false);
            }
        }

        public static bool SaveCache()
        {
            lock (_lock)
            {
                try
                {
                    // File.Create does not make missing folders, so the location is created first;
                    // a failure at any step is logged and returns false.
                    Directory.CreateDirectory(CacheFileLocation);
                    using (FileStream fs = File.Create(CacheFile))
                    {
                        new BinaryFormatter().Serialize(fs, Items);
                    }
                    return true;
                }
                catch (Exception ex)
                {
                    Logger.WriteLine("Cache could not be saved: " + ex.Message, false);
                    return false;
                }
            }
        }

        public static void ClearCache()
        {
            lock (_lock)
            {
                foreach (KeyValuePair<string, CacheItem> item in Items)
                {
                    DeleteCachePath(Path.GetDirectoryName(item.Value.AssemblyPath));
                }
                Items.Clear();
                try
                {
                    // Runs after the folders and the list are cleared; File.Delete does not throw
                    // when the file is absent.
                    File.Delete(CacheFile);
                }
                catch (Exception ex)
                {
                    Logger.WriteLine("Cache file could not be deleted: " + ex.Message, false);
                }
            }
        }
    }
}
