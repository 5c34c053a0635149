// Stand-in for the report engine's native stream object (an IStream over a managed stream) that the engine
// hands to repository and data callbacks in place of its own COM stream.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace ReportEngine
{
	[ComVisible(true)]
	public sealed class NativeStream : IStream
	{
		private readonly Stream _stream;
		public NativeStream(Stream stream) { _stream = stream; }

		/// <summary>A COM pointer (IStream) to the stream, as the engine passes it.</summary>
		public static IntPtr Pointer(Stream stream) => Marshal.GetComInterfaceForObject(new NativeStream(stream), typeof(IStream));

		public void Read(byte[] pv, int cb, IntPtr pcbRead)
		{
			int n = _stream.Read(pv, 0, cb);
			if (pcbRead != IntPtr.Zero) Marshal.WriteInt32(pcbRead, n);
		}

		public void Write(byte[] pv, int cb, IntPtr pcbWritten)
		{
			_stream.Write(pv, 0, cb);
			if (pcbWritten != IntPtr.Zero) Marshal.WriteInt32(pcbWritten, cb);
		}

		public void Seek(long dlibMove, int dwOrigin, IntPtr plibNewPosition)
		{
			long position = _stream.Seek(dlibMove, (SeekOrigin)dwOrigin);
			if (plibNewPosition != IntPtr.Zero) Marshal.WriteInt64(plibNewPosition, position);
		}

		public void SetSize(long libNewSize) => _stream.SetLength(libNewSize);
		public void Stat(out System.Runtime.InteropServices.ComTypes.STATSTG pstatstg, int grfStatFlag) => pstatstg = new System.Runtime.InteropServices.ComTypes.STATSTG { cbSize = _stream.Length, type = 2 };
		public void Commit(int grfCommitFlags) => _stream.Flush();
		public void CopyTo(IStream pstm, long cb, IntPtr pcbRead, IntPtr pcbWritten) => throw new NotSupportedException();
		public void Revert() => throw new NotSupportedException();
		public void LockRegion(long libOffset, long cb, int dwLockType) => throw new NotSupportedException();
		public void UnlockRegion(long libOffset, long cb, int dwLockType) => throw new NotSupportedException();
		public void Clone(out IStream ppstm) => throw new NotSupportedException();
	}
}
