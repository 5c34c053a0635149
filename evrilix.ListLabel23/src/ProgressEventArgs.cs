/*
 * Holds one progress value fixed at construction; only the internal constructor can create
 * instances.
 */
using System;

namespace evrilix.ListLabel23
{
    public class ProgressEventArgs : EventArgs
    {
        public int Progress { get; private set; }
        
        internal ProgressEventArgs(int progress)
        {
            Progress = progress;
        }

        private ProgressEventArgs()
        {
        }
    }
}
