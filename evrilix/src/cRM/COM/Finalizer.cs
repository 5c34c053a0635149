using System;
using System.Runtime.InteropServices;

namespace evrilix.cRM.COM
{
	/// <summary>
	/// Owns one COM reference and releases it fully at most once.
	/// </summary>
	public class Finalizer : IDisposable
	{
		private bool disposed = false;
		private object parent;



		/// <summary>
		/// With no parent, Dispose only marks the object as disposed.
		/// </summary>
		public Finalizer()
		{
		}

		public Finalizer(object parent)
		{
			this.parent = parent;
		}



		~Finalizer()
		{
			// The release is skipped on the finalizer path, because the RCW may already be
			// finalized.
			this.Dispose(false);
		}

		// Call this when done with class, to clean up if Finalize not yet called.
		public void Dispose()
		{
			this.Dispose(true);
			// After an explicit dispose, there is nothing left for the finalizer to do.
			GC.SuppressFinalize(this);
		}



		// Clean up if Finalize not yet called.
		protected virtual void Dispose(bool disposing)
		{
			// Guard against repeated calls.
			if (disposed) return;
			if (disposing)
			{
				// Only a runtime-callable wrapper can be released, and a plain .NET object is
				// skipped.
				if (parent != null && parent.GetType().IsCOMObject)
				{
					// This drops every reference count on the RCW, so other wrappers that share it
					// become unusable.
					Marshal.FinalReleaseComObject(parent);
				}
			}
			disposed = true;
		}
	}
}
