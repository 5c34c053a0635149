/*
 * Wraps a late-bound COM dialog form: properties and methods are forwarded through InvokeMember,
 * and the form's events arrive through a connection-point sink. The constructor finds the
 * connection point for one fixed interface ID and advises a DialogFormEvents sink. It routes the
 * sink's function and timer events to private methods, which run the handlers that BindFctHandler
 * and BindTimerHandler registered under the event's name. Dispose unadvises the sink using the
 * stored cookie, releases the connection point, and then disposes the Finalizer that holds the
 * form.
 */
namespace evrilix.cRM.COM
{
	using System;
	using System.Collections.Generic;
	using System.Diagnostics;
	using System.Linq;
	using System.Reflection;
	using System.Runtime.InteropServices;
	using System.Runtime.InteropServices.ComTypes;
	
	using Microsoft.Win32;
	
	using evrilix.CSharpScript.Engine;
	
	#pragma warning disable 1591
	
	public class DialogForm : IDisposable
	{
		public delegate void DialogFormFctEventHandler();
		public delegate void DialogFormTimerEventHandler();

		private object dialogForm;
		private Finalizer finalizer;
		private IConnectionPoint connectionPoint;
		private int sinkCookie;
		/// <summary>
		/// Created together with the field, so it already exists when the constructor advises it
		/// and subscribes to its events.
		/// </summary>
		private DialogFormEvents sink = new DialogFormEvents();
		/// <summary>
		/// Maps a function name, as delivered by the sink's ExecuteFct event, to its handlers in
		/// binding order. Keys use the default case-sensitive string comparison, so a name
		/// differing only in case finds no handlers.
		/// </summary>
		Dictionary<string, List<DialogFormFctEventHandler>> eventFctHandlers = new Dictionary<string, List<DialogFormFctEventHandler>>();
		/// <summary>
		/// Maps a timer name to its handlers in the same way, for the sink's timer events.
		/// </summary>
		Dictionary<string, List<DialogFormTimerEventHandler>> eventTimerHandlers = new Dictionary<string, List<DialogFormTimerEventHandler>>();

		public DialogForm(object dialogForm)
		{
			if (dialogForm == null)
			{
				throw new System.ArgumentNullException("Unable to create COM instance for dialog form");
			}

			this.dialogForm = dialogForm;
			this.finalizer = new Finalizer(this.dialogForm);

			// initialize events
			IConnectionPointContainer connectionPointContainer = this.dialogForm as IConnectionPointContainer; // get the container
			Guid guid = new Guid("BFADB1E0-FEEE-492E-B1DA-F5749AE96BD0"); // get the unique id
			// If the form does not implement IConnectionPointContainer, the as-cast above yields
			// null and this call throws NullReferenceException.
			connectionPointContainer.FindConnectionPoint(ref guid, out connectionPoint); // get the connection point

			// connect event sink to connection point
			if (connectionPoint != null)
			{
				try
				{
					// The cookie written here is the only value Dispose can pass to Unadvise, so
					// it has to stay paired with connectionPoint.
					connectionPoint.Advise(sink, out sinkCookie); // connect our event sink
				}
				catch (COMException ex)
				{
					throw new COMException("Cannot connect event sink to COM object (not registered?)", ex);
				}
			}

			// event fire back
			if (sink != null)
			{
				// The sink's delegates reference this instance, so while the COM side holds the
				// sink, the wrapper stays reachable and its destructor cannot run.
				sink.ExecuteFctEvent += new DialogFormEvents.ExecuteFctEventHandler(this.ExecuteFct);
				sink.TimerEventEvent += new DialogFormEvents.TimerEventEventHandler(this.TimerEvent);
			}

			ObjectRefList.Instance.Add(this);
			Trace.WriteLine(">>>>>>>>>>> Creating DialogForm!");
		}

		~DialogForm()
		{
			Dispose();
		}

		public void Dispose()
		{
			Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) cRMApplication!");

			// disconnect event sink from connection point
			if (connectionPoint != null)
			{
				// connectionPoint is cleared afterwards, so a second Dispose, such as the
				// destructor after an explicit call, skips Unadvise. The Finalizer, however, is
				// disposed on every call.
				connectionPoint.Unadvise(sinkCookie); // disconnect our event sink
				if (Marshal.IsComObject(connectionPoint)) Marshal.ReleaseComObject(connectionPoint);
				connectionPoint = null;
			}

			if (finalizer != null)
			{
				finalizer.Dispose();
			}
		}

		public string DialogTitle
		{
			get
			{
				return dialogForm.GetType().InvokeMember("DialogTitle", BindingFlags.GetProperty, null, dialogForm, null).ToString();
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("DialogTitle", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}
		
		public string DLIPath
		{
			get
			{
				return dialogForm.GetType().InvokeMember("DLIPath", BindingFlags.GetProperty, null, dialogForm, null).ToString();
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("DLIPath", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}

		public string IconPath
		{
			get
			{
				return dialogForm.GetType().InvokeMember("IconPath", BindingFlags.GetProperty, null, dialogForm, null).ToString();
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("IconPath", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}

		public Int16 HeightInPixel
		{
			get
			{
				// Int16.Parse throws FormatException for non-numeric text and OverflowException
				// for values outside -32768 to 32767.
				return Int16.Parse(dialogForm.GetType().InvokeMember("HeightInPixel", BindingFlags.GetProperty, null, dialogForm, null).ToString());
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("HeightInPixel", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}

		public bool Sizable
		{
			get
			{
				// A value whose text is "0" or "False" counts as false; any other value counts
				// as true.
				string text = dialogForm.GetType().InvokeMember("Sizable", BindingFlags.GetProperty, null, dialogForm, null).ToString();
				return !text.Equals("0") && !text.Equals("False", StringComparison.OrdinalIgnoreCase);
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("Sizable", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}

		public bool SizeToContent
		{
			get
			{
				string text = dialogForm.GetType().InvokeMember("SizeToContent", BindingFlags.GetProperty, null, dialogForm, null).ToString();
				// Same reading as Sizable: the text "0", or "False" in any case, gives false, and
				// any other text gives true.
				return !text.Equals("0") && !text.Equals("False", StringComparison.OrdinalIgnoreCase);
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("SizeToContent", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}

		public Int16 WidthInPixel
		{
			get
			{
				// Has the same Int16 parsing limits as HeightInPixel.
				return Int16.Parse(dialogForm.GetType().InvokeMember("WidthInPixel", BindingFlags.GetProperty, null, dialogForm, null).ToString());
			}
			set
			{
				object[] parameters = new object[] { value };
				dialogForm.GetType().InvokeMember("WidthInPixel", BindingFlags.SetProperty, null, dialogForm, parameters);
			}
		}

		private void ExecuteFct(string name)
		{
			List<DialogFormFctEventHandler> handlers = new List<DialogFormFctEventHandler>();
			// The list allocated on the line above is replaced by TryGetValue. A name with no
			// bound handlers does nothing; otherwise the handlers run synchronously, in binding
			// order, on the calling thread.
			if (this.eventFctHandlers.TryGetValue(name, out handlers))
			{
				// The live list is iterated, so a handler that binds another handler under the
				// same name during this loop makes foreach throw InvalidOperationException.
				foreach (DialogFormFctEventHandler handler in handlers)
				{
					handler();
				}
			}
		}

		private void TimerEvent(string name)
		{
			List<DialogFormTimerEventHandler> handlers = new List<DialogFormTimerEventHandler>();
			// Follows the same lookup and ordering rules as ExecuteFct, using the timer handler
			// map.
			if (this.eventTimerHandlers.TryGetValue(name, out handlers))
			{
				foreach (DialogFormTimerEventHandler handler in handlers)
				{
					handler();
				}
			}
		}
		
		public void AddTimer(string timerName, long seconds)
		{
			object[] parameters = new object[] { timerName, seconds };
			dialogForm.GetType().InvokeMember("AddTimer", BindingFlags.InvokeMethod, null, dialogForm, parameters);
		}

		public void BindFctHandler(string name, DialogFormFctEventHandler fctEventHandler)
		{
			// Binding the same delegate twice adds it twice, so it then runs twice for each event.
			// Nothing in this class removes a binding.
			if(this.eventFctHandlers.ContainsKey(name))
			{
				this.eventFctHandlers[name].Add(fctEventHandler);
			}
			else
			{
				this.eventFctHandlers.Add(name, new List<DialogFormFctEventHandler>() { fctEventHandler });
			}
		}

		public void BindTimerHandler(string name, DialogFormTimerEventHandler timerEventHandler)
		{
			if(this.eventTimerHandlers.ContainsKey(name))
			{
				this.eventTimerHandlers[name].Add(timerEventHandler);
			}
			else
			{
				this.eventTimerHandlers.Add(name, new List<DialogFormTimerEventHandler>() { timerEventHandler });
			}
		}

		public void Close()
		{
			dialogForm.GetType().InvokeMember("Close", BindingFlags.InvokeMethod, null, dialogForm, null);
		}
		
		public long DefineComboboxItems(string fieldName, string comboboxItems)
		{
			object[] parameters = new object[] { fieldName, comboboxItems };
			// The COM result is converted to text and parsed with long.Parse. A null result throws
			// NullReferenceException before any parsing happens.
			return long.Parse(dialogForm.GetType().InvokeMember("DefineComboboxItems", BindingFlags.InvokeMethod, null, dialogForm, parameters).ToString());
		}

		public void DefineFct(string name, string tooltip, bool causeCloseDialog, bool causeCallback, long retValOnClose)
		{
			// InvokeMember passes these arguments by position, so their order has to match the COM
			// method's parameter list.
			object[] parameters = new object[] { name, tooltip, causeCloseDialog, causeCallback, retValOnClose };
			dialogForm.GetType().InvokeMember("DefineFct", BindingFlags.InvokeMethod, null, dialogForm, parameters);
		}

		public void DefineFctStart()
		{
			dialogForm.GetType().InvokeMember("DefineFctStart", BindingFlags.InvokeMethod, null, dialogForm, null);
		}

		public void DefineVariable(string name, long id, string type, long length, long precision, string defaultValue)
		{
			// Six positional arguments, in the order name, id, type, length, precision,
			// defaultValue.
			object[] parameters = new object[] { name, id, type, length, precision, defaultValue };
			dialogForm.GetType().InvokeMember("DefineVariable", BindingFlags.InvokeMethod, null, dialogForm, parameters);
		}

		public void DefineVariableStart()
		{
			dialogForm.GetType().InvokeMember("DefineVariableStart", BindingFlags.InvokeMethod, null, dialogForm, null);
		}
		
		public long GetVariableContents(string name, ref string contents)
		{
			object[] parameters = new object[] { name, contents };
			// A ParameterModifier marks index 1 as by-ref, so the COM call can write back into
			// parameters[1]. The incoming value of contents is sent as that argument's initial
			// value.
			ParameterModifier[] mods = new ParameterModifier[] { new ParameterModifier(parameters.Length) };
			mods[0][1] = true;
			var result = dialogForm.GetType().InvokeMember("GetVariableContents", BindingFlags.InvokeMethod, null, dialogForm, parameters, mods, null, null);
			// The written-back value is read from the array, not from the local variable. If the
			// COM call leaves null there, ToString throws.
			contents = parameters[1].ToString();			
			return Int64.Parse(result.ToString());
		}
			
		public long GetVariableContentsVariant(string name, ref object contents)
		{		
			// As in GetVariableContents, the modifiers built below mark contents as by-ref.
			object[] parameters = new object[] { name, contents };
			ParameterModifier[] mods = new ParameterModifier[] { new ParameterModifier(parameters.Length) };
			mods[0][1] = true;
			var result = dialogForm.GetType().InvokeMember("GetVariableContentsVariant", BindingFlags.InvokeMethod, null, dialogForm, parameters, mods, null, null);
			// Unlike GetVariableContents, the written-back value is returned as an object, without
			// converting it to text.
			contents = parameters[1];
			return Int64.Parse(result.ToString());
		}

		public void Layout()
		{
			dialogForm.GetType().InvokeMember("Layout", BindingFlags.InvokeMethod, null, dialogForm, null);
		}

		public long SetFocusToField(string name, bool selectText)
		{
			object[] parameters = new object[] { name, selectText };
			return long.Parse(dialogForm.GetType().InvokeMember("SetFocusToField", BindingFlags.InvokeMethod, null, dialogForm, parameters).ToString());
		}

		public void SetForeground()
		{
			dialogForm.GetType().InvokeMember("SetForeground", BindingFlags.InvokeMethod, null, dialogForm, null);
		}

		public long SetVariableContents(string name, string contents)
		{
			object[] parameters = new object[] { name, contents };
			return long.Parse(dialogForm.GetType().InvokeMember("SetVariableContents", BindingFlags.InvokeMethod, null, dialogForm, parameters).ToString());
		}
		
		public void Show()
		{
			dialogForm.GetType().InvokeMember("Show", BindingFlags.InvokeMethod, null, dialogForm, null);
		}

		public void Update()
		{
			dialogForm.GetType().InvokeMember("Update", BindingFlags.InvokeMethod, null, dialogForm, null);
		}
	}
	
	#pragma warning restore 1591
}
