/*
 * Wraps two late-bound objects, a record set and a single record, so callers get typed methods
 * instead of raw reflection. Each member passes its own name and an argument array to
 * Type.InvokeMember on the wrapped object, then converts the reply in one of three ways:
 * Boolean.Parse or Int64.Parse of its ToString text, a new Record or RecordSet wrapper, or the raw
 * object. Every wrapper hands its inner object to a Finalizer, which releases it with
 * Marshal.FinalReleaseComObject when it is a COM object. Every wrapper also registers itself with
 * ObjectRefList, so that DisposeAll on the creating thread can release all of them at once.
 */
using System;
using System.Reflection;
using System.Diagnostics;

namespace evrilix.cRM.COM
{
	/// <summary>
	/// The wrapped object is held only as object, so member names are checked when each call runs,
	/// not when the code compiles. A misspelled or absent name fails only at run time, with
	/// whatever exception InvokeMember raises.
	/// </summary>
	public class RecordSet : IDisposable
	{
		/// <summary>
		/// May be null, which IsNull reports. Every other member first calls GetType on it and
		/// would then throw NullReferenceException.
		/// </summary>
		private Object recordSet;
		/// <summary>
		/// Owns the release of recordSet. It is created even when recordSet is null, and disposing
		/// it then releases nothing.
		/// </summary>
		private Finalizer finalizer;

		public RecordSet(Object recordSet)
		{
			this.recordSet = recordSet;
			finalizer = new Finalizer(this.recordSet);
			// Registration keeps a strong reference to this wrapper in the current thread's list.
			// The wrapper therefore stays reachable, and is not finalized, until DisposeAll on
			// this same thread clears that list.
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating RecordSet!");
		}

		/// <summary>
		/// Runs on the garbage collector's finalizer thread and goes through the same Dispose path
		/// as an explicit call.
		/// </summary>
		~RecordSet()
		{
			this.Dispose();
		}

		/// <summary>
		/// Disposing does not remove this wrapper from ObjectRefList, so a later DisposeAll calls
		/// this again. Repeat calls only write the trace line, because Finalizer ignores every call
		/// after its first Dispose.
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) RecordSet!");
			if (finalizer != null)
				finalizer.Dispose();
		}

		/// <summary>
		/// Determines whether this data object is Null.
		/// </summary>
		public Boolean IsNull()
		{
			// The one member that works when recordSet is null; all others call GetType on it
			// first.
			return recordSet == null;
		}

		public Record CurrentRecord
		{
			get
			{
				// Invoked as a method rather than read as a property. A null reply yields null,
				// not a Record wrapping null.
				object o = recordSet.GetType().InvokeMember("CurrentRecord",
					System.Reflection.BindingFlags.InvokeMethod,
					null, recordSet, null);

				if (o != null)
				{
					return new Record(o);
				}
				else
				{
					return null;
				}
			}
		}

		public Record CurrentRecordBuffered
		{
			get
			{
				// Same pattern as CurrentRecord under a different member name. Each read creates
				// and registers a fresh Record wrapper, even when the target hands back the same
				// inner object.
				object o = recordSet.GetType().InvokeMember("CurrentRecordBuffered",
					System.Reflection.BindingFlags.InvokeMethod,
					null, recordSet, null);

				if (o != null)
				{
					return new Record(o);
				}
				else
				{
					return null;
				}
			}
		}

		public Record CurrentRecordSynchronized
		{
			get
			{
				// Like the two properties above, every read asks the target again; nothing is
				// cached in this wrapper.
				object o = recordSet.GetType().InvokeMember("CurrentRecordSynchronized",
					System.Reflection.BindingFlags.InvokeMethod,
					null, recordSet, null);

				if (o != null)
				{
					return new Record(o);
				}
				else
				{
					return null;
				}
			}
		}

		public Int64 RecCount
		{
			get
			{
				// Read with GetProperty and parsed from the reply's text. An Int32 reply of 42
				// becomes "42" and then 42L. A null reply throws on ToString, and non-numeric text
				// throws FormatException.
				return Int64.Parse(
					recordSet.GetType().InvokeMember("RecCount",
					System.Reflection.BindingFlags.GetProperty,
					null, recordSet, null).ToString());
			}
		}

		public Int64 SortOrder
		{
			get
			{
				return Int64.Parse(
					recordSet.GetType().InvokeMember("SortOrder",
					System.Reflection.BindingFlags.GetProperty,
					null, recordSet, null).ToString());
			}
			set
			{
				// The new value is boxed as Int64 in a one-element array and written with
				// SetProperty.
				Object[] args = new Object[1];
				args[0] = value;

				recordSet.GetType().InvokeMember("SortOrder",
					System.Reflection.BindingFlags.SetProperty,
					null, recordSet, args);
			}
		}

		public Boolean DeleteAllRecords()
		{
			// Boolean.Parse accepts only "True" or "False", in any case and with surrounding
			// whitespace ignored. A reply whose text is anything else, such as a number, throws
			// FormatException instead of being read as true or false.
			return Boolean.Parse(
				recordSet.GetType().InvokeMember("DeleteAllRecords",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, null).ToString());
		}

		public Record DialogSelectRecord(String windowTitle)
		{
			Object[] args = new Object[1];
			args[0] = windowTitle;

			// Returns null when the late-bound call returns null. Otherwise it returns a new,
			// registered Record.
			Object o = recordSet.GetType().InvokeMember("DialogSelectRecord",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, args);

			Record r = null;
			if (o != null)
			{
				r = new Record(o);
			}

			return r;
		}

		public Record DialogSelectRecord(String windowTitle,
			Boolean allowUserDefinedSortOrder)
		{
			// Same member name as above, with allowUserDefinedSortOrder added as a second
			// positional argument.
			Object[] args = new Object[2];
			args[0] = windowTitle;
			args[1] = allowUserDefinedSortOrder;

			Object o = recordSet.GetType().InvokeMember("DialogSelectRecord",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, args);

			Record r = null;
			if (o != null)
			{
				r = new Record(o);
			}

			return r;
		}

		public RecordSet DialogSelectRecordMultiple(String windowTitle)
		{
			Object[] args = new Object[1];
			args[0] = windowTitle;

			Object o = recordSet.GetType().InvokeMember(
				"DialogSelectRecordMultiple",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, args);

			RecordSet r = null;
			if (o != null)
			{
				// The reply is wrapped as a separate RecordSet. That wrapper registers itself with
				// ObjectRefList and owns the release of its own inner object, independent of this
				// one.
				r = new RecordSet(o);
			}

			return r;
		}

		public RecordSet DialogSelectRecordMultiple(String windowTitle,
			Boolean allowUserDefinedSortOrder)
		{
			Object[] args = new Object[2];
			args[0] = windowTitle;
			args[1] = allowUserDefinedSortOrder;

			Object o = recordSet.GetType().InvokeMember(
				"DialogSelectRecordMultiple",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, args);

			RecordSet r = null;
			if (o != null)
			{
				r = new RecordSet(o);
			}

			return r;
		}

		public Boolean ExecuteInstantReportByName(String Name)
		{
			Object[] args = new Object[1];
			args[0] = Name;

			// The name is the only argument. A false reply is returned as false, not raised as an
			// exception.
			return Boolean.Parse(
				recordSet.GetType().InvokeMember("ExecuteInstantReportByName",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		/// <summary>
		/// Export and Import below each send one format string and return the parsed reply.
		/// </summary>
		public Boolean Export(String format)
		{
			Object[] args = new Object[1];
			args[0] = format;

			return Boolean.Parse(recordSet.GetType().InvokeMember("Export",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean FindRecordByEmail(String email, Boolean reduceMail)
		{
			Object[] args = new Object[2];
			args[0] = email;
			args[1] = reduceMail;

			// No parameter names are passed to InvokeMember, so the slot order (email, then
			// reduceMail) is what the target receives. Reordering these assignments changes which
			// parameter gets which value.
			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"FindRecordByEmail",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean FindRecordByEmail(String email, Boolean reduceMail,
			Boolean useCurrentQuery)
		{
			// Same member, with useCurrentQuery appended as a third positional slot.
			Object[] args = new Object[3];
			args[0] = email;
			args[1] = reduceMail;
			args[2] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"FindRecordByEmail",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, args).ToString());
		}

		public Boolean FindRecordByPhoneNumber(String phoneNo,
			Boolean reducePhoneNo)
		{
			Object[] args = new Object[2];
			args[0] = phoneNo;
			args[1] = reducePhoneNo;

			// Mirrors FindRecordByEmail, with phoneNo and reducePhoneNo in the first two slots.
			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"FindRecordByPhoneNumber",
				System.Reflection.BindingFlags.InvokeMethod,
				null, recordSet, args).ToString());
		}

		public Boolean FindRecordByPhoneNumber(String phoneNo,
			Boolean reducePhoneNo, Boolean useCurrentQuery)
		{
			Object[] args = new Object[3];
			args[0] = phoneNo;
			args[1] = reducePhoneNo;
			args[2] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"FindRecordByPhoneNumber",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean Import(String format)
		{
			Object[] args = new Object[1];
			args[0] = format;

			return Boolean.Parse(recordSet.GetType().InvokeMember("Import",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		/// <summary>
		/// The four Move methods send a null argument array, meaning no arguments, and return the
		/// parsed Boolean reply.
		/// </summary>
		public Boolean MoveFirst()
		{
			return Boolean.Parse(recordSet.GetType().InvokeMember("MoveFirst",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				null).ToString());
		}

		public Boolean MoveLast()
		{
			return Boolean.Parse(recordSet.GetType().InvokeMember("MoveLast",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				null).ToString());
		}

		public Boolean MoveNext()
		{
			return Boolean.Parse(recordSet.GetType().InvokeMember("MoveNext",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				null).ToString());
		}

		public Boolean MovePrevious()
		{
			return Boolean.Parse(
				recordSet.GetType().InvokeMember("MovePrevious",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				null).ToString());
		}

		public Record NewRecord()
		{
			// Starts as null and is replaced only when the reply is non-null, giving the same
			// null-to-null mapping as the CurrentRecord properties.
			Record r = null;

			Object o = recordSet.GetType().InvokeMember("NewRecord",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				null);

			if (o != null)
			{
				r = new Record(o);
			}
			return r;
		}

		public Boolean PrintCard(String media, String fileName,
			Boolean silent, Boolean range, String outputFileName)
		{
			// Six positional slots, with the last fixed to true. This overload therefore behaves
			// like the six-parameter overload below called with UseModalPreviewWindow set to true.
			// PrintLabel and PrintReport follow the same layout.
			Object[] args = new Object[6];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = range;
			args[4] = outputFileName;
			args[5] = true;

			return Boolean.Parse(recordSet.GetType().InvokeMember("PrintCard",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean PrintLabel(String media, String fileName,
			Boolean silent, Boolean range, String outputFileName)
		{
			Object[] args = new Object[6];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = range;
			args[4] = outputFileName;
			args[5] = true;

			return Boolean.Parse(recordSet.GetType().InvokeMember("PrintLabel",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean PrintReport(String media, String fileName,
			Boolean silent, Boolean range, String outputFileName)
		{
			Object[] args = new Object[6];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = range;
			args[4] = outputFileName;
			args[5] = true;

			return Boolean.Parse(recordSet.GetType().InvokeMember("PrintReport",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean PrintCard(String media, String fileName, 
			Boolean silent, Boolean range, String outputFileName, 
			Boolean UseModalPreviewWindow)
		{
			// Same six slots as the five-parameter overload, but the caller supplies the last one.
			Object[] args = new Object[6];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = range;
			args[4] = outputFileName;
			args[5] = UseModalPreviewWindow;

			return Boolean.Parse(recordSet.GetType().InvokeMember("PrintCard",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean PrintLabel(String media, String fileName,
			Boolean silent, Boolean range, String outputFileName,
			Boolean UseModalPreviewWindow)
		{
			Object[] args = new Object[6];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = range;
			args[4] = outputFileName;
			args[5] = UseModalPreviewWindow;

			return Boolean.Parse(recordSet.GetType().InvokeMember("PrintLabel",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean PrintReport(String media, String fileName, 
			Boolean silent, Boolean range, String outputFileName,
			Boolean UseModalPreviewWindow)
		{
			Object[] args = new Object[6];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = range;
			args[4] = outputFileName;
			args[5] = UseModalPreviewWindow;

			return Boolean.Parse(recordSet.GetType().InvokeMember("PrintReport",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Int64 RecCountWithoutGeoCoordinates(String aliasName)
		{
			Object[] args = new Object[1];
			args[0] = aliasName;

			// Invoked as a method with the alias name. The reply is parsed the same way as
			// RecCount, so non-numeric text throws FormatException.
			return Int64.Parse(recordSet.GetType().InvokeMember(
				"RecCountWithoutGeoCoordinates",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean RelationalAppend(String name)
		{
			Object[] args = new Object[1];
			args[0] = name;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"RelationalAppend",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean RelationalAppendDirect(Relation relation,
			String parameter)
		{
			Object[] args = new Object[2];
			// Sends relation.relation, the inner value held by the Relation argument, rather than
			// the Relation itself. A null relation throws NullReferenceException here, before any
			// call is made.
			args[0] = relation.relation;
			args[1] = parameter;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"RelationalAppendDirect",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SendBulkMail(String templatePath,
			String errorTagFilePath)
		{
			// Two string slots: the template path first, the error file path second.
			Object[] args = new Object[2];
			args[0] = templatePath;
			args[1] = errorTagFilePath;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SendBulkMail",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SendMailDialog(String address, String subject,
			String contents)
		{
			// The four-argument overload below sends the same three strings plus files as a fourth
			// slot.
			Object[] args = new Object[3];
			args[0] = address;
			args[1] = subject;
			args[2] = contents;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SendMailDialog",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SendMailDialog(String address, String subject,
			String contents, String files)
		{
			Object[] args = new Object[4];
			args[0] = address;
			args[1] = subject;
			args[2] = contents;
			args[3] = files;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SendMailDialog",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SendMAPIMail(String address, String subject,
			String contents, String files, Int64 showDialog)
		{
			Object[] args = new Object[5];
			args[0] = address;
			args[1] = subject;
			args[2] = contents;
			args[3] = files;
			// showDialog goes into the fifth slot as an Int64, not as a Boolean.
			args[4] = showDialog;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SendMAPIMail",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilter(String filterContents)
		{
			Object[] args = new Object[1];
			args[0] = filterContents;

			// This form sends no useCurrentQuery slot at all; the overload below adds it as a
			// second argument.
			return Boolean.Parse(recordSet.GetType().InvokeMember("SetFilter",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilter(String filterContents,
			Boolean useCurrentQuery)
		{
			Object[] args = new Object[2];
			args[0] = filterContents;
			args[1] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember("SetFilter",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByCurrentSortOrder(String filterContents,
			Int64 searchType, Int64 caseSensitive)
		{
			// searchType and caseSensitive are both sent as Int64 values in slots 1 and 2, after
			// the filter text.
			Object[] args = new Object[3];
			args[0] = filterContents;
			args[1] = searchType;
			args[2] = caseSensitive;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByCurrentSortOrder",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByCurrentSortOrder(String filterContents,
			Int64 searchType, Int64 caseSensitive,
			Boolean useCurrentQuery)
		{
			Object[] args = new Object[4];
			args[0] = filterContents;
			args[1] = searchType;
			args[2] = caseSensitive;
			args[3] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByCurrentSortOrder",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByFieldName(String fieldName,
			String contents, Int64 searchType, Int64 caseSensitive)
		{
			// Field name first, then contents, then the two Int64 options; the overload below
			// appends useCurrentQuery as a fifth slot.
			Object[] args = new Object[4];
			args[0] = fieldName;
			args[1] = contents;
			args[2] = searchType;
			args[3] = caseSensitive;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByFieldName",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByFieldName(String fieldName,
			String contents, Int64 searchType, Int64 caseSensitive,
			Boolean useCurrentQuery)
		{
			Object[] args = new Object[5];
			args[0] = fieldName;
			args[1] = contents;
			args[2] = searchType;
			args[3] = caseSensitive;
			args[4] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByFieldName",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByGeo(Int64 geoFilterType,
			Int64 filterOperation, Int64 uncodedRecordAction,
			Int64 multipleResultAction, String aliasName, String address,
			Int64 distance)
		{
			// Seven positional slots in this order: geoFilterType, filterOperation,
			// uncodedRecordAction, multipleResultAction, aliasName, address, distance. Moving any
			// assignment would send values to the wrong parameters of the target.
			Object[] args = new Object[7];
			args[0] = geoFilterType;
			args[1] = filterOperation;
			args[2] = uncodedRecordAction;
			args[3] = multipleResultAction;
			args[4] = aliasName;
			args[5] = address;
			args[6] = distance;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByGeo",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByGeo(Int64 geoFilterType,
			Int64 filterOperation, Int64 uncodedRecordAction,
			Int64 multipleResultAction, String aliasName,
			String address, Int64 distance, Boolean useCurrentQuery)
		{
			// Same seven slots as above, with useCurrentQuery added as an eighth.
			Object[] args = new Object[8];
			args[0] = geoFilterType;
			args[1] = filterOperation;
			args[2] = uncodedRecordAction;
			args[3] = multipleResultAction;
			args[4] = aliasName;
			args[5] = address;
			args[6] = distance;
			args[7] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByGeo",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByName(String name)
		{
			Object[] args = new Object[1];
			args[0] = name;

			// One name argument; the overload below adds useCurrentQuery.
			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByName",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByName(String name,
			Boolean useCurrentQuery)
		{
			Object[] args = new Object[2];
			args[0] = name;
			args[1] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByName",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterByPrimaryKey(String primaryKeyContent)
		{
			Object[] args = new Object[1];
			args[0] = primaryKeyContent;

			// The key content is sent as a single string argument.
			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterByPrimaryKey",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterDirectSQL(String sqlQuery)
		{
			Object[] args = new Object[1];
			// The query text is forwarded unchanged as the single argument.
			args[0] = sqlQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterDirectSQL",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean SetFilterDirectSQL(String sqlQuery,
			Boolean useCurrentQuery)
		{
			Object[] args = new Object[2];
			args[0] = sqlQuery;
			args[1] = useCurrentQuery;

			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"SetFilterDirectSQL",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}

		public Boolean Synchronize(String format)
		{
			Object[] args = new Object[1];
			args[0] = format;

			// One format string, the same shape as Export and Import.
			return Boolean.Parse(recordSet.GetType().InvokeMember(
				"Synchronize",
				System.Reflection.BindingFlags.InvokeMethod, null, recordSet,
				args).ToString());
		}
	}

	/// <summary>
	/// Wraps one late-bound record with the same forwarding pattern, disposal and registration as
	/// RecordSet. It reads and writes field contents and forwards record-level calls.
	/// </summary>
	public class Record : IDisposable
	{
		/// <summary>
		/// Public, unlike RecordSet's field, so callers can read or replace the inner object.
		/// Replacing it does not change which object the Finalizer releases, because the Finalizer
		/// keeps the original.
		/// </summary>
		public Object record;

		private Finalizer finalizer;

		public Record(Object record)
		{
			this.record = record;
			// A Finalizer is created only for a non-null object, so disposing a Record that wraps
			// null releases nothing.
			if (this.record != null)
			{
				finalizer = new Finalizer(this.record);
			}
			// Registered even when record is null, so ObjectRefList keeps the wrapper until
			// DisposeAll runs on this thread.
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Record!");
		}

		~Record()
		{
			// Runs on the finalizer thread through the same Dispose path as an explicit call.
			this.Dispose();
		}

		/// <summary>
		/// When no Finalizer exists, that is, when the wrapper holds null, this only writes the
		/// trace line. Repeat calls are ignored by the Finalizer's disposed flag.
		/// </summary>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Record!");
			if (finalizer != null)
				finalizer.Dispose();
		}

		public Boolean IsNull()
		{
			// The only member that works when record is null.
			return record == null;
		}

		public Boolean Editable
		{
			get
			{
				// Read with GetProperty rather than InvokeMethod, then parsed like the other
				// Boolean replies.
				return Boolean.Parse(
					record.GetType().InvokeMember("Editable",
					System.Reflection.BindingFlags.GetProperty,
					null, record, null).ToString());
			}
		}

		public Boolean Deletable
		{
			get
			{
				return Boolean.Parse(
					record.GetType().InvokeMember("Deletable",
					System.Reflection.BindingFlags.GetProperty,
					null, record, null).ToString());
			}
		}

		/// <summary>
		/// AddToFavorites, AddToHistory and AddToPhoneManager each send no arguments and return the
		/// parsed reply.
		/// </summary>
		public Boolean AddToFavorites()
		{
			return Boolean.Parse(
				record.GetType().InvokeMember("AddToFavorites",
				System.Reflection.BindingFlags.InvokeMethod,
				null, record, null).ToString());
		}

		public Boolean AddToHistory()
		{
			return Boolean.Parse(
				record.GetType().InvokeMember("AddToHistory",
				System.Reflection.BindingFlags.InvokeMethod,
				null, record, null).ToString());
		}

		public Boolean AddToPhoneManager()
		{
			return Boolean.Parse(
				record.GetType().InvokeMember("AddToPhoneManager",
				System.Reflection.BindingFlags.InvokeMethod,
				null, record, null).ToString());
		}

		public Boolean Delete()
		{
			// Deleting does not dispose this wrapper or release the inner object.
			return Boolean.Parse(record.GetType().InvokeMember("Delete",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				null).ToString());
		}

		public Boolean DialNumber(String fieldName)
		{
			Object[] args = new Object[1];
			args[0] = fieldName;

			// The field name is the only argument.
			return Boolean.Parse(record.GetType().InvokeMember("DialNumber",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public String GetContentsByFormula(String formula)
		{
			Object[] args = new Object[1];
			args[0] = formula;

			// Returns the reply's ToString text. A null reply throws NullReferenceException
			// instead of returning null, unlike GetContentsValueByFormula, which returns the raw
			// reply.
			return record.GetType().InvokeMember("GetContentsByFormula",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString();
		}

		public String GetContentsByName(String fieldName)
		{
			Object[] args = new Object[1];
			args[0] = fieldName;

			// Same text conversion as GetContentsByFormula, so a null reply also throws here.
			return record.GetType().InvokeMember("GetContentsByName",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString();
		}

		public Boolean GetContentsByNameToFile(String fieldName, String file)
		{
			Object[] args = new Object[2];
			args[0] = fieldName;
			args[1] = file;

			// Field name first, then the file path.
			return Boolean.Parse(record.GetType().InvokeMember(
				"GetContentsByNameToFile",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Object GetContentsValueByFormula(String formula)
		{
			Object[] args = new Object[1];
			args[0] = formula;

			// Returns the reply untouched, so its runtime type, or null, reaches the caller
			// exactly as the target produced it.
			return record.GetType().InvokeMember("GetContentsValueByFormula",
				System.Reflection.BindingFlags.InvokeMethod, null, record, args);
		}

		public Object GetContentsValueByName(String fieldName)
		{
			Object[] args = new Object[1];
			args[0] = fieldName;

			return record.GetType().InvokeMember("GetContentsValueByName",
				System.Reflection.BindingFlags.InvokeMethod, null, record, args);
		}

		public Boolean Lock()
		{
			// Nothing in this class calls Unlock, not even Dispose, so every Lock is left for the
			// caller to pair.
			return Boolean.Parse(record.GetType().InvokeMember("Lock",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				null).ToString());
		}

		public Boolean PrintCard(String media, String fileName,
			Boolean silent, String outputFileName)
		{
			// Five slots, one fewer than the RecordSet versions, because there is no range
			// argument. The last slot is fixed to true, which matches the five-parameter overload
			// below called with UseModalPreviewWindow true.
			Object[] args = new Object[5];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = outputFileName;
			args[4] = true;

			return Boolean.Parse(record.GetType().InvokeMember("PrintCard",
				System.Reflection.BindingFlags.InvokeMethod, null, record, args).ToString());
		}

		public Boolean PrintLabel(String media, String fileName,
			Boolean silent, String outputFileName)
		{
			Object[] args = new Object[5];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = outputFileName;
			args[4] = true;

			return Boolean.Parse(record.GetType().InvokeMember("PrintLabel",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean PrintReport(String media, String fileName,
			Boolean silent, String outputFileName)
		{
			Object[] args = new Object[5];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = outputFileName;
			args[4] = true;

			return Boolean.Parse(record.GetType().InvokeMember("PrintReport",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean PrintCard(String media, String fileName, bool silent, String outputFileName, Boolean UseModalPreviewWindow)
		{
			// silent uses the bool alias, the same type as Boolean. Here the caller sets the fifth
			// slot.
			Object[] args = new Object[5];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = outputFileName;
			args[4] = UseModalPreviewWindow;

			return Boolean.Parse(record.GetType().InvokeMember("PrintCard",
				System.Reflection.BindingFlags.InvokeMethod, null, record, args).ToString());
		}

		public Boolean PrintLabel(String media, String fileName, bool silent, String outputFileName, Boolean UseModalPreviewWindow)
		{
			Object[] args = new Object[5];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = outputFileName;
			args[4] = UseModalPreviewWindow;

			return Boolean.Parse(record.GetType().InvokeMember("PrintLabel",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean PrintReport(String media, String fileName, bool silent, String outputFileName, Boolean UseModalPreviewWindow)
		{
			Object[] args = new Object[5];
			args[0] = media;
			args[1] = fileName;
			args[2] = silent;
			args[3] = outputFileName;
			args[4] = UseModalPreviewWindow;

			return Boolean.Parse(record.GetType().InvokeMember("PrintReport",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean Save()
		{
			// Sends no arguments and returns the parsed reply.
			return Boolean.Parse(record.GetType().InvokeMember("Save",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				null).ToString());
		}

		public Boolean SaveRecordRef(String fileName)
		{
			Object[] args = new Object[1];
			args[0] = fileName;

			// The file name is the only argument.
			return Boolean.Parse(record.GetType().InvokeMember("SaveRecordRef",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SendMailDirect(String eMailAddress, String subject,
			String contents, String files)
		{
			Object[] args = new Object[4];
			args[0] = eMailAddress;
			args[1] = subject;
			args[2] = contents;
			args[3] = files;

			// Four string slots: address, subject, contents, files.
			return Boolean.Parse(record.GetType().InvokeMember(
				"SendMailDirect",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SendRecordRef(String emailAddress, String subject,
			String contents)
		{
			Object[] args = new Object[3];
			args[0] = emailAddress;
			args[1] = subject;
			args[2] = contents;

			// Three string slots; unlike SendMailDirect, there is no files slot.
			return Boolean.Parse(record.GetType().InvokeMember("SendRecordRef",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SendSingleMail(String templatePath)
		{
			Object[] args = new Object[1];
			args[0] = templatePath;

			return Boolean.Parse(record.GetType().InvokeMember(
				"SendSingleMail",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SendSingleMail(String templatePath, String files)
		{
			// Same member as above, with files appended as a second slot.
			Object[] args = new Object[2];
			args[0] = templatePath;
			args[1] = files;

			return Boolean.Parse(record.GetType().InvokeMember(
				"SendSingleMail",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SendSingleMailDialog(String templatePath)
		{
			Object[] args = new Object[1];
			args[0] = templatePath;

			return Boolean.Parse(record.GetType().InvokeMember(
				"SendSingleMailDialog",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SendSingleMailDialog(String templatePath, String files)
		{
			// Same member as above, with files appended as a second slot.
			Object[] args = new Object[2];
			args[0] = templatePath;
			args[1] = files;

			return Boolean.Parse(record.GetType().InvokeMember(
				"SendSingleMailDialog",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SetContentsByFormula(String fieldName, String formula)
		{
			Object[] args = new Object[2];
			args[0] = fieldName;
			args[1] = formula;

			// Both values are strings: the field name first, then the formula.
			return Boolean.Parse(record.GetType().InvokeMember(
				"SetContentsByFormula",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SetContentsByName(String fieldName, String contents)
		{
			Object[] args = new Object[2];
			args[0] = fieldName;
			args[1] = contents;

			// Both arguments are strings, whereas SetContentsValueByFormula below takes its second
			// argument as object and passes a non-string value through unchanged.
			return Boolean.Parse(record.GetType().InvokeMember(
				"SetContentsByName",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SetContentsByNameFromFile(String fieldName,
			String fileName)
		{
			Object[] args = new Object[2];
			args[0] = fieldName;
			args[1] = fileName;

			return Boolean.Parse(record.GetType().InvokeMember(
				"SetContentsByNameFromFile",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SetContentsByNameToNull(String fieldName)
		{
			Object[] args = new Object[1];
			args[0] = fieldName;

			// Sends only the field name. Setting the field to null is chosen by the member name,
			// not by passing a null argument.
			return Boolean.Parse(record.GetType().InvokeMember(
				"SetContentsByNameToNull",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SetContentsValueByFormula(String fieldName,
			Object formula)
		{
			Object[] args = new Object[2];
			args[0] = fieldName;
			args[1] = formula;

			// formula is typed Object, so whatever value the caller supplies is placed in the
			// second slot without conversion.
			return Boolean.Parse(record.GetType().InvokeMember(
				"SetContentsValueByFormula",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean SetContentsValueByName(String fieldName,
			String content)
		{
			Object[] args = new Object[2];
			args[0] = fieldName;
			args[1] = content;

			// Takes content as String, unlike SetContentsValueByFormula's Object argument.
			return Boolean.Parse(record.GetType().InvokeMember(
				"SetContentsValueByName",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean TransferData(String transferTemplate)
		{
			Object[] args = new Object[1];
			args[0] = transferTemplate;

			// The template name is the only argument.
			return Boolean.Parse(record.GetType().InvokeMember(
				"TransferData",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				args).ToString());
		}

		public Boolean Unlock()
		{
			// Sends no arguments; see Lock for how the two calls pair.
			return Boolean.Parse(record.GetType().InvokeMember("Unlock",
				System.Reflection.BindingFlags.InvokeMethod, null, record,
				null).ToString());
		}
	}
}
