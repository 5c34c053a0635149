using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
using System.Reflection;

namespace evrilix.cRM.COM
{
	/// <summary>
	/// Interface to a user.
	/// </summary>
	public class User : IDisposable
	{
		#region Fields (2) 

		private object user;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes an User object from an existing COM object.
		/// </summary>
		public User(object user)
		{
			// The raw COM reference is kept as object and every member is reached by name through
			// InvokeMember, so no type library is needed at compile time, but misspelled member
			// names only fail at run time with a MissingMethodException or COMException.
			this.user = user;
			// Release of the COM object is delegated to the Finalizer helper; this wrapper never
			// releases the reference itself.
			this.finalizer = new Finalizer(this.user);
			// Registering in ObjectRefList keeps a reference to the wrapper, so it is not
			// collected while it stays listed and the destructor below does not run until then.
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating User!");
		}

		#endregion Constructors 

		#region Methods (3) 

		// Public Methods (3) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~User()
		{
			// Runs on the finalizer thread, so Dispose may be reached twice (explicitly and here);
			// repeated calls go to finalizer.Dispose each time because the field is never cleared.
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) User!");
			// Guards against a constructor that failed before the finalizer field was assigned,
			// which would otherwise throw from the destructor.
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}

		/// <summary>
		/// Indicates whether the wrapped COM object is null.
		/// </summary>
		/// <returns>true if the object is not valid.</returns>
		public bool IsNull()
		{
			// Only reports whether a null COM object was wrapped; it does not detect a reference
			// that has already been released, and every property below throws
			// NullReferenceException when this is true.
			return (this.user == null);
		}
		#endregion Methods 

		#region Properties (24) 

		// Public Properties (24) 

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public int AbsenceState
		{
			get 
			{
				// Late-bound read through IDispatch: the COM value is turned into text and parsed,
				// so a null result raises NullReferenceException and text that is not an integer
				// raises FormatException rather than returning a default.
				string _result = this.user.GetType().InvokeMember("AbsenceState", BindingFlags.GetProperty, null, this.user, null).ToString();
				// int.Parse uses the current culture; the value is whatever the COM object's
				// ToString produced, e.g. "2" gives 2.
				return int.Parse(_result);	
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string Assistant
		{
			get 
			{
				return this.user.GetType().InvokeMember("Assistant", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		/// <summary>
		/// Every string property below calls ToString on the returned value, so a null from the COM
		/// side throws instead of yielding null or an empty string.
		/// </summary>
		public string Department
		{
			get 
			{
				return this.user.GetType().InvokeMember("Department", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Email
		{
			get 
			{
				return this.user.GetType().InvokeMember("Email", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Email2
		{
			get 
			{
				return this.user.GetType().InvokeMember("Email2", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Fax
		{
			get 
			{
				return this.user.GetType().InvokeMember("Fax", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string FirstName
		{
			get 
			{
				return this.user.GetType().InvokeMember("FirstName", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string GroupNames
		{
			get 
			{
				return this.user.GetType().InvokeMember("GroupNames", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public bool IsLoggedIn
		{
			get 
			{
				// bool.Parse accepts only "True" or "False" (case-insensitive, surrounding
				// whitespace allowed), so a COM property that returns a numeric VARIANT_BOOL such
				// as -1 would fail here rather than map to true.
				string _result = this.user.GetType().InvokeMember("IsLoggedIn", BindingFlags.GetProperty, null, this.user, null).ToString();
				return bool.Parse(_result);	
			} 
		}
		public string LastName
		{
			get 
			{
				return this.user.GetType().InvokeMember("LastName", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string LoginName
		{
			get 
			{
				return this.user.GetType().InvokeMember("LoginName", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Mobile
		{
			get 
			{
				return this.user.GetType().InvokeMember("Mobile", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Phone
		{
			get 
			{
				return this.user.GetType().InvokeMember("Phone", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Phone2
		{
			get 
			{
				return this.user.GetType().InvokeMember("Phone2", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Position
		{
			get 
			{
				return this.user.GetType().InvokeMember("Position", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Signature
		{
			get 
			{
				return this.user.GetType().InvokeMember("Signature", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string ShortName
		{
			get 
			{
				return this.user.GetType().InvokeMember("ShortName", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string TimeZone
		{
			get 
			{
				return this.user.GetType().InvokeMember("TimeZone", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		public string Title
		{
			get 
			{
				return this.user.GetType().InvokeMember("Title", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string UserDefined1
		{
			get 
			{
				return this.user.GetType().InvokeMember("UserDefined1", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string UserDefined2
		{
			get 
			{
				return this.user.GetType().InvokeMember("UserDefined2", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string UserDefined3
		{
			get 
			{
				return this.user.GetType().InvokeMember("UserDefined3", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string UserDefined4
		{
			get 
			{
				return this.user.GetType().InvokeMember("UserDefined4", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
		public string UserDefined5
		{
			get 
			{
				return this.user.GetType().InvokeMember("UserDefined5", BindingFlags.GetProperty, null, this.user, null).ToString();
			} 
		}
		#endregion Properties 

	}
	/// <summary>
	/// Interface for document management
	/// </summary>
	public class DocMngr : IDisposable
	{
		#region Fields (2) 

		/// <summary>
		/// Same ownership pattern as User: raw late-bound reference plus a Finalizer that owns its
		/// release.
		/// </summary>
		private object docmngr;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes a DocMngr object from an existing COM object.
		/// </summary>
		public DocMngr(object docmngr)
		{
			this.docmngr = docmngr;
			this.finalizer = new Finalizer(this.docmngr);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating DocMngr!");
		}

		#endregion Constructors 

		#region Methods (6) 

		// Public Methods (6) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~DocMngr()
		{
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) DocMngr!");
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}

		/// <summary>
		/// Indicates whether the wrapped COM object is null.
		/// </summary>
		/// <returns>true if the object is not valid.</returns>
		public bool IsNull()
		{
			return (this.docmngr == null);
		}
		/// <summary>
		/// Insert a new document at the end of one relation
		/// </summary>
		/// <param name="record">Record of relation's main table to which the file is added</param>
		/// <param name="relation">Relation to which the file is added</param>
		/// <param name="file">Name (valid Windows path) of the file that is added</param>
		/// <param name="docDescriptionCfg">Document description configuration. Possible values: "none" (smallest version; no additional information required), "minimal" (recommended way, compromise between stable configuration and minimal effort), "standard" (standard way; uses EML to read so that sender and recipient are in the CRM document description)</param>
		/// <returns>true if the method succeeds.</returns>
		public bool AppendFile(Record record, Relation relation, string file, string docDescriptionCfg)
		{
			// The wrapped COM objects are checked up front so a missing record or relation fails
			// with a clear InvalidComObjectException instead of passing null into the COM call; a
			// null Record or Relation argument itself still throws NullReferenceException here.
			if (record.record == null)
			{
				throw new System.Runtime.InteropServices.InvalidComObjectException("Unable to obtain COM object for record");
			}
			if (relation.relation == null)
			{
				throw new System.Runtime.InteropServices.InvalidComObjectException("Unable to obtain COM object for relation");
			}
			// Parameter order must match the COM method's signature exactly, because InvokeMember
			// binds by position: record, relation, file path, description configuration.
			object[] parameters = new object[] {record.record, relation.relation, file, docDescriptionCfg};
			string _result = this.docmngr.GetType().InvokeMember("AppendFile", BindingFlags.InvokeMethod, null, this.docmngr, parameters).ToString();
			// A failure reported as false returns false; only an exception from the COM call or a
			// non-boolean result escapes as an exception.
			return bool.Parse(_result);	
		}
		/// <summary>
		/// Insert a new document at the end of one relation
		/// </summary>
		/// <param name="record">Record of relation's main table to which the file is added</param>
		/// <param name="relation">Relation to which the file is added</param>
		/// <param name="file">Name (valid Windows path) of the file that is added</param>
		/// <param name="docDescriptionCfg">Document description configuration. Possible values: "none" (smallest version; no additional information required), "minimal" (recommended way, compromise between stable configuration and minimal effort), "standard" (standard way; uses EML to read so that sender and recipient are in the CRM document description)</param>
		/// <returns>Record of type activities that was created by the operation.</returns>
		/// <remarks>If the method fails null/Nothing is returned</remarks>
		public Record AppendFileExt(Record record, Relation relation, string file, string docDescriptionCfg)
		{
			if (record.record == null)
			{
				throw new System.Runtime.InteropServices.InvalidComObjectException("Unable to obtain COM object for record");
			}
			if (relation.relation == null)
			{
				throw new System.Runtime.InteropServices.InvalidComObjectException("Unable to obtain COM object for relation");
			}
			object[] parameters = new object[] {record.record, relation.relation, file, docDescriptionCfg};
			// The result is kept as object, not converted to text, because it is a COM object to
			// be wrapped as a Record.
			object _result = this.docmngr.GetType().InvokeMember("AppendFileExt", BindingFlags.InvokeMethod, null, this.docmngr, parameters);
			// Null from the COM side signals failure and is passed through as null, so callers
			// must check before using the returned Record.
			if (_result != null)
				return new Record (_result);
			else
				return null;	
		}
		/// <summary>
		/// Insert a file into the database as new record in activities
		/// </summary>
		/// <param name="viewName">View name in which the file is added</param>
		/// <param name="recordID">Record of relation's main table to which the file is added</param>
		/// <param name="relationToken">Relation representation token</param>
		/// <param name="file">Name (valid Windows path) of the file that is added</param>
		/// <param name="docDescriptionCfg">Document description configuration. Possible values: "none" (smallest version; no additional information required), "minimal" (recommended way, compromise between stable configuration and minimal effort), "standard" (standard way; uses EML to read so that sender and recipient are in the CRM document description)</param>
		/// <returns>Record of type activities that was created by the operation.</returns>
		/// <remarks>relationToken is a textual representation of the relation that holds the document records</remarks>
		/// <remarks>If the method fails null/Nothing is returned (see the description of the Application object for an explanation of the tokens)</remarks>
		public Record AppendFileExt2(string viewName, string recordID, string relationToken, string file, string docDescriptionCfg)
		{
			// Unlike AppendFileExt, this overload takes plain strings and performs no validation;
			// the view, record ID and relation token are checked only by the COM side.
			object[] parameters = new object[] {viewName, recordID, relationToken, file, docDescriptionCfg};
			object result = this.docmngr.GetType().InvokeMember("AppendFileExt2", BindingFlags.InvokeMethod, null, this.docmngr, parameters);
			if (result != null)
				return new Record(result);
			return null;	
		}
		#endregion Methods 

		#region Properties (1) 

		// Public Properties (1) 

		public OLEError LastError
		{
			get 
			{
				// LastError is read with InvokeMethod, not GetProperty as elsewhere; the COM
				// object must accept a method-style call for this name.
				object _result = this.docmngr.GetType().InvokeMember("LastError", BindingFlags.InvokeMethod, null, this.docmngr, null);
				// No error object yields null rather than an empty OLEError.
				if (_result != null)
					return new OLEError (_result);
				else
					return null;		
			} 
		}
		#endregion Properties 

	}
	/// <summary>
	/// Interface for conducting operations connected with invoking the phone manager.
	/// </summary>
	public class PhoneManager : IDisposable
	{
		#region Fields (2) 

		private object phonemanager;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes an PhoneManager object from an existing COM object.
		/// </summary>
		public PhoneManager(object phonemanager)
		{
			this.phonemanager = phonemanager;
			this.finalizer = new Finalizer(this.phonemanager);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating PhoneManager!");
		}

		#endregion Constructors 

		#region Methods (8) 

		// Public Methods (8) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~PhoneManager()
		{
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) PhoneManager!");
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}

		/// <summary>
		/// Indicates whether the wrapped COM object is null.
		/// </summary>
		/// <returns>true if the object is not valid.</returns>
		public bool IsNull()
		{
			return (this.phonemanager == null);
		}
		/// <summary>
		/// Shows the Call manager
		/// </summary>
		public void Activate()
		{
			this.phonemanager.GetType().InvokeMember("Activate", BindingFlags.InvokeMethod, null, this.phonemanager, null);
		}
		/// <summary>
		/// Dials the number passed as a telephone number
		/// </summary>
		/// <param name="number">The telephone number</param>
		public void Dial(string number)
		{
			// The number is passed unchanged as text; any formatting or validation of the dial
			// string happens on the COM side.
			object[] parameters = new object[] {number};
			this.phonemanager.GetType().InvokeMember("Dial", BindingFlags.InvokeMethod, null, this.phonemanager, parameters);
		}
		/// <summary>
		/// Invokes phone menu item
		/// </summary>
		/// <param name="menuID">ID of menu command (see CRM documentation for details)</param>
		/// <param name="synchron">'True'/'False' the result of the operation is known when the method returns or the result of the operation comes later asynchron</param>
		/// <returns>true if the method succeeds.</returns>
		/// <remarks>For possible Menu-IDs, see CRM documentation</remarks>
		[Obsolete("Please use InvokeMenu(long, bool) instead.")]
		public bool InvokeMenu(long menuID, string synchron)
		{
			// Passes the string as-is, so the COM side receives "True" or "False" text instead of
			// a boolean; kept only for compatibility with the bool overload below.
			object[] parameters = new object[] {menuID, synchron};
			string _result = this.phonemanager.GetType().InvokeMember("InvokeMenu", BindingFlags.InvokeMethod, null, this.phonemanager, parameters).ToString();
			return bool.Parse(_result);	
		}
		/// <summary>
		/// Invokes phone menu item
		/// </summary>
		/// <param name="menuID">ID of menu command (see CRM documentation for details)</param>
		/// <param name="synchron">'True'/'False' the result of the operation is known when the method returns or the result of the operation comes later asynchron</param>
		/// <returns>true if the method succeeds.</returns>
		/// <remarks>For possible Menu-IDs, see CRM documentation</remarks>
		public bool InvokeMenu(long menuID, bool synchron)
		{
			object[] parameters = new object[] {menuID, synchron};
			// When synchron is false the returned value reflects only whether the request was
			// accepted, since the outcome arrives later.
			string _result = this.phonemanager.GetType().InvokeMember("InvokeMenu", BindingFlags.InvokeMethod, null, this.phonemanager, parameters).ToString();
			return bool.Parse(_result);	
		}
		/// <summary>
		/// Send an SMS
		/// </summary>
		/// <param name="number">Phone number of the recipient</param>
		/// <param name="text">Text of the SMS</param>
		public void SendSMS(string number, string text)
		{
			object[] parameters = new object[] {number, text};
			this.phonemanager.GetType().InvokeMember("SendSMS", BindingFlags.InvokeMethod, null, this.phonemanager, parameters);
		}
		#endregion Methods 

		#region Properties (1) 

		// Public Properties (1) 

		public CallList CallList
		{
			get 
			{
				// Unlike the other object-returning members, null is not checked here, so a null
				// CallList from the COM side is wrapped and IsNull on it returns true.
				return new CallList(this.phonemanager.GetType().InvokeMember("CallList", BindingFlags.GetProperty, null, this.phonemanager, null));	
			} 
		}
		#endregion Properties 

	}
	/// <summary>
	/// Inteface that provides a list of call items that are displayed in the call notification box.
	/// </summary>
	public class CallList : IDisposable
	{
		#region Fields (2) 

		private object callList;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes an CallList object from an existing COM object.
		/// </summary>
		public CallList(object callList)
		{
			// CallList, CallItem, TimeManager and Appointments follow the same wrapper pattern:
			// late-bound reference, Finalizer-owned release, registration in ObjectRefList.
			this.callList = callList;
			this.finalizer = new Finalizer(this.callList);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating CallList!");
		}

		#endregion Constructors 

		#region Methods (3) 

		// Public Methods (3) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~CallList()
		{
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) CallList!");
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}

		/// <summary>
		/// Indicates whether the wrapped COM object is null.
		/// </summary>
		/// <returns>true if the object is not valid.</returns>
		public bool IsNull()
		{
			return (this.callList == null);
		}
		#endregion Methods 

		#region Properties (2) 

		// Public Properties (2) 

		public long Count
		{
			get 
			{
				string _result = this.callList.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, this.callList, null).ToString();
				// long.Parse accepts the textual count; each wrapper returned by Item registers
				// its own entry in ObjectRefList, so iterating large lists adds one tracked
				// wrapper per call.
				return long.Parse(_result);	
			} 
		}
		public CallItem Item(long index)
		{
			// The index is forwarded as is; whether it is zero- or one-based and what happens out
			// of range is decided by the COM collection.
			object[] parameters = new object[] {index};
			object _result = this.callList.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, this.callList, parameters);
			// A null item is returned as null instead of an empty wrapper.
			if (_result != null)
				return new CallItem (_result);
			else
				return null;	
		}
		#endregion Properties 

	}
	/// <summary>
	/// Interface that represents a single entry within the call notification box.
	/// </summary>
	public class CallItem : IDisposable
	{
		#region Fields (2) 

		private object callItem;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes an CallItem object from an existing COM object.
		/// </summary>
		public CallItem(object callItem)
		{
			this.callItem = callItem;
			this.finalizer = new Finalizer(this.callItem);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating CallItem!");
		}

		#endregion Constructors 

		#region Methods (4) 

		// Public Methods (4) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~CallItem()
		{
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) CallItem!");
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}
		public bool GotoRecord()
		{
			// Returns the COM result parsed as bool; false indicates the target record could not
			// be opened.
			string _result = this.callItem.GetType().InvokeMember("GotoRecord", BindingFlags.InvokeMethod, null, this.callItem, null).ToString();
			return bool.Parse(_result);	
		}
		public void Remove()
		{
			// After Remove, this wrapper still holds the COM reference; further member calls
			// depend on how the COM object handles a removed item.
			this.callItem.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, this.callItem, null);
		}
		#endregion Methods 

		#region Properties (5) 

		// Public Properties (5) 

		public long DialRetriesCount
		{
			get 
			{
				string _result = this.callItem.GetType().InvokeMember("DialRetriesCount", BindingFlags.GetProperty, null, this.callItem, null).ToString();
				return long.Parse(_result);	
			} 
		}
		public string FirstInfo
		{
			get 
			{
				return this.callItem.GetType().InvokeMember("FirstInfo", BindingFlags.GetProperty, null, this.callItem, null).ToString();
			} 
		}
		public string Info
		{
			get 
			{
				return this.callItem.GetType().InvokeMember("Info", BindingFlags.GetProperty, null, this.callItem, null).ToString();
			} 
		}
		public string LastInfo
		{
			get 
			{
				return this.callItem.GetType().InvokeMember("LastInfo", BindingFlags.GetProperty, null, this.callItem, null).ToString();
			} 
		}
		public string Number
		{
			get 
			{
				return this.callItem.GetType().InvokeMember("Number", BindingFlags.GetProperty, null, this.callItem, null).ToString();
			} 
		}
		#endregion Properties 

	}
	/// <summary>
	/// Interface for conducting operations connected with the time manager.
	/// </summary>
	public class TimeManager : IDisposable
	{
		#region Fields (2) 

		private object timemanager;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes a TimeManager object from an existing COM object.
		/// </summary>
		internal TimeManager(object timemanager)
		{
			// Constructor is internal, so scripts receive a TimeManager only through code in this
			// assembly, not by wrapping arbitrary objects.
			this.timemanager = timemanager;
			this.finalizer = new Finalizer(this.timemanager);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating TimeManager!");
		}

		#endregion Constructors 

		#region Methods (4) 

		// Public Methods (4) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~TimeManager()
		{
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) TimeManager!");
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}

		/// <summary>
		/// Indicates whether the wrapped COM object is null.
		/// </summary>
		/// <returns>true if the object is not valid.</returns>
		public bool IsNull()
		{
			return (this.timemanager == null);
		}
		/// <summary>
		/// Call this when you have finished updating items in the collection after using actions like Add, RemoveAll or Remove
		/// </summary>
		public void UpdateViews()
		{
			// Changes made through Add, Remove or RemoveAll are not shown until this is called, so
			// call it once after a batch of edits rather than after each one.
			this.timemanager.GetType().InvokeMember("UpdateViews", BindingFlags.InvokeMethod, null, this.timemanager, null);
		}
		#endregion Methods 

		#region Properties (8) 

		// Public Properties (8) 

		/// <summary>
		/// The current view in the time manager
		/// </summary>
		public long ActiveView
		{
			get 
			{
				string _result = this.timemanager.GetType().InvokeMember("ActiveView", BindingFlags.GetProperty, null, this.timemanager, null).ToString();
				return long.Parse(_result);	
			} 
			set 
			{
				// The setter passes the long boxed in a one-element array; SetProperty expects the
				// new value as the sole argument.
				object[] parameters = new object[] {value};
				this.timemanager.GetType().InvokeMember("ActiveView", BindingFlags.SetProperty, null, this.timemanager, parameters);
			} 
		}
		public Appointments Appointments
		{
			get 
			{
				object _result = this.timemanager.GetType().InvokeMember("Appointments", BindingFlags.GetProperty, null, this.timemanager, null);
				if (_result != null)
					return new Appointments (_result);
				else
					return null;		
			} 
		}
		public string CurrentUser
		{
			get 
			{
				return this.timemanager.GetType().InvokeMember("CurrentUser", BindingFlags.GetProperty, null, this.timemanager, null).ToString();
			} 
		}
		/// <summary>
		/// The GUID of the to time manager host
		/// </summary>
		public string HostID
		{
			get 
			{
				return this.timemanager.GetType().InvokeMember("HostID", BindingFlags.GetProperty, null, this.timemanager, null).ToString();
			} 
		}
		/// <summary>
		/// If the current host is enabled for reminders
		/// </summary>
		public bool ShowReminder
		{
			get 
			{
				string _result = this.timemanager.GetType().InvokeMember("ShowReminder", BindingFlags.GetProperty, null, this.timemanager, null).ToString();
				return bool.Parse(_result);	
			} 
		}
		/// <summary>
		/// The default to-do collection in the time manager
		/// </summary>
		public ToDos ToDos
		{
			get 
			{
				object _result = this.timemanager.GetType().InvokeMember("ToDos", BindingFlags.GetProperty, null, this.timemanager, null);
				if (_result != null)
					return new ToDos(_result);
				return null;		
			} 
		}
		/// <summary>
		/// The current date in the tim manager
		/// </summary>
		public DateTime ViewDate
		{
			get 
			{
				string _result = this.timemanager.GetType().InvokeMember("ViewDate", BindingFlags.GetProperty, null, this.timemanager, null).ToString();
				// DateTime.Parse uses the current culture, so the round trip through ToString
				// depends on the COM date text matching that culture's format.
				return DateTime.Parse(_result);	
			} 
			set 
			{
				// The setter passes a DateTime, which COM interop marshals as a DATE value,
				// avoiding the culture issue of the getter.
				object[] parameters = new object[] {value};
				this.timemanager.GetType().InvokeMember("ViewDate", BindingFlags.SetProperty, null, this.timemanager, parameters);
			} 
		}
		/// <summary>
		/// The visible state of the time manager window
		/// </summary>
		public bool Visible
		{
			get 
			{
				string _result = this.timemanager.GetType().InvokeMember("Visible", BindingFlags.GetProperty, null, this.timemanager, null).ToString();
				return bool.Parse(_result);	
			} 
			set 
			{
				object[] parameters = new object[] {value};
				this.timemanager.GetType().InvokeMember("Visible", BindingFlags.SetProperty, null, this.timemanager, parameters);
			} 
		}
		#endregion Properties 

	}
	/// <summary>
	/// Interface to an appointments collection
	/// </summary>
	public class Appointments : IDisposable
	{
		#region Fields (2) 

		private object appointments;
		private Finalizer finalizer;

		#endregion Fields 

		#region Constructors (1) 

		/// <summary>
		/// Constructor, initializes an Appointments object from an existing COM object.
		/// </summary>
		public Appointments(object appointments)
		{
			this.appointments = appointments;
			this.finalizer = new Finalizer(this.appointments);
			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating Appointments!");
		}

		#endregion Constructors 

		#region Methods (9) 

		// Public Methods (9) 

		/// <summary>
		/// Overriden destructor
		/// </summary>
		~Appointments()
		{
			Dispose();
		}

		/// <summary>
		/// Dispose object
		/// </summary>
		/// <remarks>
		/// Manually release COM object
		/// </remarks>
		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) Appointments!");
			if (this.finalizer != null)
				this.finalizer.Dispose();
		}

		/// <summary>
		/// Indicates whether the wrapped COM object is null.
		/// </summary>
		/// <returns>true if the object is not valid.</returns>
		public bool IsNull()
		{
			return (this.appointments == null);
		}
		/// <summary>
		/// Adds an appointment to the Collection. The appointment becomes valid at the time of the Save-call
		/// </summary>
		public Appointment Add()
		{
			// Stays null when the COM Add returns nothing, so callers must check before calling
			// Save on the new appointment.
			Appointment _appointmentObject = null;	
			object result = this.appointments.GetType().InvokeMember("Add", BindingFlags.InvokeMethod, null, this.appointments, null);
			if ( result != null)
			{
				_appointmentObject = new Appointment(result);
			}
			return _appointmentObject;
		}
		public Appointment Item(long index)
		{
			object[] parameters = new object[] {index};
			// Null from the COM collection is mapped to null instead of a wrapper around null.
			object result = this.appointments.GetType().InvokeMember("Item", BindingFlags.InvokeMethod, null, this.appointments, parameters);
			if (result != null)
				return new Appointment(result);
			return null;
		}
		/// <summary>
		/// Gets an Appointment item by its unique ID
		/// </summary>
		public Appointment ItemByUniqueID(string uniqueID)
		{
			object[] parameters = new object[] {uniqueID};
			Appointment appointmentObject = null;
			object result = this.appointments.GetType().InvokeMember("ItemByUniqueID", BindingFlags.InvokeMethod, null, this.appointments, parameters);
			if (result != null)
				appointmentObject = new Appointment(result);
			return appointmentObject;
		}
		/// <summary>
		/// Remove the appointment at Index from the collection. Changes become valid after Save is called
		/// </summary>
		public bool Remove(long index)
		{
			object[] parameters = new object[] {index};
			// The index refers to the current collection order, so removing in a loop shifts later
			// indices; remove from the highest index down.
			string result = this.appointments.GetType().InvokeMember("Remove", BindingFlags.InvokeMethod, null, this.appointments, parameters).ToString();
			return bool.Parse(result);
		}
		/// <summary>
		/// Removes all the appointments from the collection. Changes become valid after a Save-call
		/// </summary>
		public void RemoveAll()
		{
			this.appointments.GetType().InvokeMember("RemoveAll", BindingFlags.InvokeMethod, null, this.appointments, null);
		}
		/// <summary>
		/// Sets the filter condition for an appointment collection
		/// </summary>
		/// <param name="filterType">The appointment type</param>
		/// <param name="hostDatabase">The database name</param>
		/// <param name="hostRecordID">The host ID in the database</param>
		/// <param name="userName">The user ID in the database</param>
		/// <returns>true if the method succeeds.</returns>
		public bool SetFilter(long filterType, string hostDatabase, long hostRecordID, string userName)
		{
			// All four values are forwarded positionally; an invalid combination is reported by a
			// false return, not by an exception.
			object[] parameters = new object[] {filterType, hostDatabase, hostRecordID, userName};
			string _result = this.appointments.GetType().InvokeMember("SetFilter", BindingFlags.InvokeMethod, null, this.appointments, parameters).ToString();
			return bool.Parse(_result);	
		}
		#endregion Methods 

		#region Properties (1) 

		// Public Properties (1) 

		/// <summary>
		/// The number of collection members
		/// </summary>
		public long Count
		{
			get 
			{
				string _result = this.appointments.GetType().InvokeMember("Count", BindingFlags.GetProperty, null, this.appointments, null).ToString();
				// Count reflects the collection as filtered by SetFilter, including pending Add
				// and Remove changes before Save.
				return long.Parse(_result);	
			} 
		}
		#endregion Properties 

	}
}
