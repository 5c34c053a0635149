// Logger interfaces and the helper that supplies the wrapper's default loggers.
using System;
using System.Collections.Generic;
using System.Diagnostics;

[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("evrilixListLabel23AdhocDesign")]

namespace evrilix.ListLabel23
{
	/// <summary>
	/// Each level method takes a composite format string and its arguments; WantOutput answers
	/// whether a given level and category would be written, so a caller can check before building
	/// costly arguments.
	/// </summary>
	public interface ILlLogger
	{
		bool WantOutput(LogLevels level, LogCategory category);
		void Debug(LogCategory category, string message, params object[] args);
		void Info(LogCategory category, string message, params object[] args);
		void Warn(LogCategory category, string message, params object[] args);
		void Error(LogCategory category, string message, params object[] args);
	}

	public interface ISupportsLogger
	{
		void SetLogger(ILlLogger logger, bool overrideExisting);
	}

	/// <summary>
	/// Holds two shared loggers and an exception helper: DummyLogger writes nothing, and
	/// LlCoreDebugOutputLogger writes to Trace.
	/// </summary>
	internal static class LoggingHelper
	{
		/// <summary>Writes through Trace; a null sink writes nothing.</summary>
		internal class LlCoreDebugSink2LoggerAdapter : ILlLogger, IDisposable
		{
			/// <summary>
			/// Fixed at construction: when true, WantOutput returns false and every level method
			/// returns without writing.
			/// </summary>
			private readonly bool _silent;
			internal LlCoreDebugSink2LoggerAdapter(bool silent) { _silent = silent; }
			/// <summary>
			/// Always builds a writing adapter, the same as passing false.
			/// </summary>
			internal LlCoreDebugSink2LoggerAdapter(ListLabel parent) : this(false) { }
			public bool WantOutput(LogLevels level, LogCategory category) => !_silent;
			/// <summary>
			/// With no arguments the message is written as it stands, so braces in it need no
			/// escaping. With arguments it goes through string.Format first: Info(category, "{0}
			/// rows", 3) writes "INFO", the category in brackets and "3 rows".
			/// </summary>
			private void Write(string level, LogCategory category, string message, object[] args)
			{
				if (!_silent) Trace.WriteLine(string.Format("{0} [{1}] {2}", level, category, args == null || args.Length == 0 ? message : string.Format(message, args)));
			}
			public void Debug(LogCategory category, string message, params object[] args) => Write("DEBUG", category, message, args);
			public void Info(LogCategory category, string message, params object[] args) => Write("INFO", category, message, args);
			public void Warn(LogCategory category, string message, params object[] args) => Write("WARN", category, message, args);
			public void Error(LogCategory category, string message, params object[] args) => Write("ERROR", category, message, args);
			public void Dispose() { }
		}

		internal sealed class FixedDebugSink2LoggerAdapter : LlCoreDebugSink2LoggerAdapter
		{
			/// <summary>
			/// A zero pointer gives a silent adapter; any other value gives one that writes to
			/// Trace.
			/// </summary>
			internal FixedDebugSink2LoggerAdapter(IntPtr debugSink) : base(debugSink == IntPtr.Zero) { }
		}

		internal static readonly ILlLogger DummyLogger = new LlCoreDebugSink2LoggerAdapter(true);
		internal static readonly ILlLogger LlCoreDebugOutputLogger = new LlCoreDebugSink2LoggerAdapter(false);

		/// <summary>
		/// With no logger given, the Trace-writing LlCoreDebugOutputLogger is used. The exception
		/// goes in as an argument, not as the format string, so braces in its text are not read as
		/// format items, and its ToString output is what is written.
		/// </summary>
		internal static void LogExceptionDetails(Exception ex, ILlLogger logger = null)
		{
			(logger ?? LlCoreDebugOutputLogger).Error(LogCategory.Net, "{0}", ex);
		}
	}

	/// <summary>Dictionary whose values are unique as well: adding a value that another key holds throws ArgumentException.</summary>
	public class UniqueValueDictionary<TKey, TValue> : Dictionary<TKey, TValue>
	{
		private readonly ILlLogger _logger;
		/// <summary>
		/// The logger may be null; the duplicate warning is then skipped, but the exception is
		/// still thrown.
		/// </summary>
		public UniqueValueDictionary(ILlLogger logger) { _logger = logger; }

		/// <summary>
		/// These members hide the base ones rather than override them, so the uniqueness check runs
		/// only for calls made through a UniqueValueDictionary-typed variable. Dictionary or
		/// interface references reach the base members directly.
		/// </summary>
		public new TValue this[TKey key]
		{
			get => base[key];
			// Setting a key to the value it already holds passes, because the key's own pair is
			// skipped: with {a:1, b:2}, this[a] = 1 succeeds and this[a] = 2 throws.
			set { CheckUnique(key, value); base[key] = value; }
		}

		/// <summary>
		/// CheckUnique skips equal keys, so a key that is already present gets past it; base.Add
		/// then throws ArgumentException for that key.
		/// </summary>
		public new void Add(TKey key, TValue value) { CheckUnique(key, value); base.Add(key, value); }

		/// <summary>
		/// Scans every pair, so each insertion takes time linear in the count. Static object.Equals
		/// treats two nulls as equal, so a null value can sit under only one key.
		/// </summary>
		private void CheckUnique(TKey key, TValue value)
		{
			foreach (var pair in this)
				if (!Equals(pair.Key, key) && Equals(pair.Value, value))
				{
					_logger?.Warn(LogCategory.Net, "Value '{0}' is already used by '{1}'.", value, pair.Key);
					throw new ArgumentException("Value already used by another key.", nameof(value));
				}
		}
	}

	public interface ITranslationList
	{
		void Add(string itemName, string itemDisplayName);
		void Add(string itemName, string itemDisplayName, int LCID);
	}

	public interface IQueryableTranslationList
	{
		bool Contains(string itemName, int LCID);
		bool Empty { get; }
		IEnumerable<int> LCIDs { get; }
		ICollection<KeyValuePair<string, string>> this[int lcid] { get; }
		string GetItemDisplayName(string itemName, bool returnItemIfNotFound, int LCID);
		string GetItemDisplayName(string itemName, bool returnItemIfNotFound);
		string GetItemDisplayName(string itemName);
	}

	public interface IQueryableIdentifierTranslationList : IQueryableTranslationList
	{
		void SetupComplexIdentifier(string itemName);
		string GetComplexItemDisplayString(string complexItem, int LCID, string parentTable);
	}

	public interface ILocalizationDictionary
	{
		ITranslationList Tables { get; }
		ITranslationList Relations { get; }
		ITranslationList SortOrders { get; }
		ITranslationList StaticTexts { get; }
		ITranslationList Identifiers { get; }
	}

	public interface IQueryableLocalizationDictionary
	{
		IQueryableTranslationList Tables { get; }
		IQueryableTranslationList Relations { get; }
		IQueryableTranslationList SortOrders { get; }
		IQueryableTranslationList StaticTexts { get; }
		IQueryableIdentifierTranslationList Identifiers { get; }
		void Clear();
	}

	public interface ILlRtfEventSink
	{
		void OnContentsChanged();
		void OnSelectionChanged(int type, int min, int max);
		bool OnKeyDown(int keyCode, int lParam);
		bool OnKeyUp(int keyCode, int lParam);
		bool OnChar(int character, int lParam);
		bool OnDialogKey(bool down, int keyCode, int lParam);
	}
}
