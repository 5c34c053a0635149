/*
 * Keeps, per managed thread, a list of disposable wrappers so they can be released together.
 * Wrappers register themselves through Add on the thread that created them. A later DisposeAll on
 * that same thread disposes that thread's list and drops its entry. One shared dictionary is
 * guarded by a static lock, and the single instance comes from a nested holder class.
 */
using System;
using System.Collections.Generic;
using System.Threading;

namespace evrilix.cRM.COM
{
	public sealed class ObjectRefList
	{
		private Dictionary<Int32, List<IDisposable>> _objectsToDispose = new Dictionary<Int32, List<IDisposable>>();



		public static ObjectRefList Instance { get { return Nested.Instance; } }



		private class Nested
		{
			// Explicit static constructor to tell C# compiler
			// not to mark type as beforefieldinit
			static Nested() { }

			internal static readonly ObjectRefList Instance = new ObjectRefList();
		}



		[Serializable]
		public class ObjectReferenceListException : Exception
		{

			public ObjectReferenceListException() { }

			public ObjectReferenceListException(string message) : base(message) { }

			public ObjectReferenceListException(string message, Exception inner) : base(message, inner) { }
		}



		private ObjectRefList()
		{
			
		}



		private static readonly object _lock = new object();
		private static readonly ObjectRefList _instance = new ObjectRefList();



		internal void Add(IDisposable disposableObject)
		{
			lock (_lock)
			{
				Int32 currentThreadId = Thread.CurrentThread.ManagedThreadId;
				if (_objectsToDispose.ContainsKey(currentThreadId))
				{
					List<IDisposable> referenceList;

					if (_objectsToDispose.TryGetValue(currentThreadId, out referenceList))
					{
						// Inserting at the front makes DisposeAll release the newest first: adding
						// A then B gives [B, A], so B is disposed before A.
						referenceList.Insert(0, disposableObject);
					}
					else
					{
						throw new ObjectReferenceListException("Object could not be added to reference list");
					}
				}
				else
				{
					_objectsToDispose.Add(currentThreadId, new List<IDisposable>() { disposableObject });
				}
			}
		}



		public void DisposeAll()
		{
			lock (_lock)
			{
				Int32 currentThreadId = Thread.CurrentThread.ManagedThreadId;
				List<IDisposable> referenceList;

				// Only the calling thread's list is touched. A thread that registered nothing, or
				// already ran DisposeAll, gets the exception below.
				if (_objectsToDispose.TryGetValue(currentThreadId, out referenceList))
				{
					foreach (IDisposable obj in referenceList)
					{
						obj.Dispose();
					}

					referenceList.Clear();
					_objectsToDispose.Remove(currentThreadId);
				}
				else
				{
					throw new ObjectReferenceListException("Objects could not be disposed by reference list");
				}
			}
		}
	}
}
