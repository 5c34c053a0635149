// Small helpers of the wrapper: constants, identifier and stream helpers, a Stream over the engine's IStream.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
	internal enum Error { S_OK = 0, E_FAIL = unchecked((int)0x80004005) }

	internal enum DelayedInformationMode { BeginDataConnection = 1, Filter = 2 }

	internal enum DesignerFunctionOptions { Language = 1, IsConstantForConstantData = 2 }

	internal enum LlStringsConstants { Any = 1, Double, Date, String, DesignerFunctionBool, Drawing, Barcode }

	public static class LlDeclareChartRow
	{
		public const int ForObjects = 1;
	}

	public enum LlDesignerPrintJob
	{
		StartPreview = 1, StartExport = 2, AbortPreview = 3, AbortExport = 4, FinalizePreview = 5, FinalizeExport = 6,
		GetPreviewJobState = 7, GetExportJobState = 8
	}

	/// <summary>Builds a dictionary by chained Add calls.</summary>
	internal sealed class DictionaryBuilder<TKey, TValue>
	{
		private readonly Dictionary<TKey, TValue> _dictionary = new Dictionary<TKey, TValue>();
		public DictionaryBuilder<TKey, TValue> Add(TKey key, TValue value) { _dictionary[key] = value; return this; }
		public Dictionary<TKey, TValue> Build() => _dictionary;
	}

	/// <summary>Splits used identifiers ("Table.Column") into the column names of one table.</summary>
	internal sealed class UsedIdentifierHelper
	{
		private readonly ReadOnlyCollection<string> _identifiers;
		public UsedIdentifierHelper(ReadOnlyCollection<string> identifiers) { _identifiers = identifiers; }

		/// <summary>With viaRelations, identifiers reached through a relation whose child is the table count as well.</summary>
		public ReadOnlyCollection<string> GetIdentifiersForTable(IDataProvider provider, string tableName, bool viaRelations)
		{
			var prefixes = new List<string> { tableName + "." };
			if (viaRelations && provider?.Relations != null)
				prefixes.AddRange(provider.Relations.Where(r => r.ChildTableName == tableName).Select(r => r.RelationName + "."));
			var columns = new List<string>();
			foreach (string identifier in _identifiers ?? new ReadOnlyCollection<string>(new string[0]))
				foreach (string prefix in prefixes)
					if (identifier.StartsWith(prefix, StringComparison.OrdinalIgnoreCase))
					{
						string column = identifier.Substring(prefix.Length);
						if (column.IndexOf('.') < 0 && !columns.Contains(column)) columns.Add(column);
					}
			return columns.AsReadOnly();
		}
	}

	internal static class GDIPlusHelper
	{
		/// <summary>A Graphics on the device context, clipped to the rectangle; with scale, in hundredths of a millimetre.</summary>
		public static Graphics GetGraphicsFromhDC(IntPtr hDC, IntPtr refhDC, Rectangle clip, bool scale)
		{
			Graphics graphics = hDC != IntPtr.Zero ? Graphics.FromHdc(hDC) : Graphics.FromImage(new Bitmap(Math.Max(1, clip.Width), Math.Max(1, clip.Height)));
			if (scale) graphics.PageUnit = GraphicsUnit.Millimeter;
			graphics.SetClip(clip);
			return graphics;
		}
	}

	internal static class StreamSerializationHelper
	{
		/// <summary>Writes the stream to a temporary file named after baseName with the extension; with a fresh name, the base name gets a unique suffix.</summary>
		public static string StreamToFile(Stream stream, string baseName, string extension, bool uniqueName)
		{
			string name = uniqueName ? Path.Combine(Path.GetTempPath(), baseName + Guid.NewGuid().ToString("N")) : Path.Combine(Path.GetDirectoryName(Path.GetFullPath(baseName)), Path.GetFileNameWithoutExtension(baseName));
			string file = name + "." + extension.TrimStart('.');
			using (var target = File.Create(file))
			{
				if (stream.CanSeek) stream.Position = 0;
				stream.CopyTo(target);
			}
			return file;
		}

		/// <summary>Copies the file into the stream; with deleteFile the file is removed afterwards.</summary>
		public static void FileToStream(string file, Stream stream, bool deleteFile)
		{
			using (var source = File.OpenRead(file))
			{
				if (stream.CanSeek) { stream.Position = 0; stream.SetLength(0); }
				source.CopyTo(stream);
			}
			if (stream.CanSeek) stream.Position = 0;
			if (deleteFile) File.Delete(file);
		}
	}

	/// <summary>A Stream over a native IStream pointer handed in by the engine.</summary>
	internal sealed class ComStreamWrapper : Stream
	{
		private readonly IStream _stream;
		public ComStreamWrapper(IntPtr nativeStream) { _stream = (IStream)Marshal.GetObjectForIUnknown(nativeStream); }

		public override bool CanRead => true;
		public override bool CanSeek => true;
		public override bool CanWrite => true;

		public override long Length
		{
			get { _stream.Stat(out System.Runtime.InteropServices.ComTypes.STATSTG stat, 1); return stat.cbSize; }
		}

		public override long Position
		{
			get => Seek(0, SeekOrigin.Current);
			set => Seek(value, SeekOrigin.Begin);
		}

		public override int Read(byte[] buffer, int offset, int count)
		{
			byte[] chunk = offset == 0 ? buffer : new byte[count];
			IntPtr read = Marshal.AllocHGlobal(sizeof(int));
			try
			{
				_stream.Read(chunk, count, read);
				int n = Marshal.ReadInt32(read);
				if (offset != 0) Array.Copy(chunk, 0, buffer, offset, n);
				return n;
			}
			finally { Marshal.FreeHGlobal(read); }
		}

		public override void Write(byte[] buffer, int offset, int count)
		{
			byte[] chunk = offset == 0 ? buffer : buffer.Skip(offset).Take(count).ToArray();
			_stream.Write(chunk, count, IntPtr.Zero);
		}

		public override long Seek(long offset, SeekOrigin origin)
		{
			IntPtr position = Marshal.AllocHGlobal(sizeof(long));
			try
			{
				_stream.Seek(offset, (int)origin, position);
				return Marshal.ReadInt64(position);
			}
			finally { Marshal.FreeHGlobal(position); }
		}

		public override void SetLength(long value) => _stream.SetSize(value);
		public override void Flush() => _stream.Commit(0);
	}
}
