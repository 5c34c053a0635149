/*
 * Shared base for print workers that tracks a per-thread debug sink and a negative single-thread
 * id. The id is used to register a job's core when ForceSingleThread is set.
 */
using System;
using System.Threading;

#pragma warning disable


namespace evrilix.ListLabel23 {
    internal class ListLabelWorkerBase {
        internal static int _lastSingleThreadId;
        protected ListLabel _parent;

        protected void CreateDebugSinkForWorkerThread() {
            // A sink is registered only for multi-threaded printing with an explicit logger. In
            // every other case the handle stays zero and Release does nothing.
            if (!_parent.ForceSingleThread && _parent.HasExplicitLogger()) {
                _registeredDebugSinkHandle = LlCore.SetDebugSinkForCurrentThreadFromLogger(_parent.Logger);
            }
        }
        protected void ReleaseDebugSinkForWorkerThread() {
            if (_registeredDebugSinkHandle != IntPtr.Zero) {
                LlCore.LlRemoveDebugSinkForCurrentThread(_registeredDebugSinkHandle);
                // Zeroing the handle makes repeated Release calls harmless.
                _registeredDebugSinkHandle = IntPtr.Zero;
            }
        }

        int? _mySingleThreadId = null;
        internal int SingleThreadId {
            get {
                if (!_mySingleThreadId.HasValue) {
                    // Ids count down from zero across all workers, -1 then -2 and so on. Each
                    // worker draws one lazily and pushes it onto the parent's stack.
                    Interlocked.Decrement(ref _lastSingleThreadId);
                    _mySingleThreadId = _lastSingleThreadId;
                    _parent.RunningPrintJobsInSingleThreadedMode.Push(_mySingleThreadId.Value);
                }

                return _mySingleThreadId.Value;
            }
        }

        internal void ReleaseSingleThreadId() {
            // Pops the top entry of the parent's stack and clears the cached id, so the next
            // access draws a new id.
            _parent.RunningPrintJobsInSingleThreadedMode.Pop();
            _mySingleThreadId = null;
        }

        IntPtr _registeredDebugSinkHandle = IntPtr.Zero;
    }
}
#pragma warning restore
