using System;
using System.Collections.Generic;
using evrilix.CSharpScript.Engine;
using evrilix.CSharpScript.Utilities;

namespace zaltaRix
{
	public partial class CSharpScriptManagedWrapper
	{
		public CSharpScriptManagedWrapper()
		{
			_cSharpScript = new CSharpScriptEngine();
			_cSharpScriptUnmanagedWrapper = new CSharpScriptUnmanagedWrapper();
		}

		// The wrapper is copied into the script domain with the delegates; its peer stays a proxy,
		// so these calls reach the host's callbacks in the host's domain.
		private object VarHandlerGetWrapper(string objectName, string variableName)
		{
			return _cSharpScriptUnmanagedWrapper.VarHandlerGet(objectName, variableName);
		}

		private void VarHandlerSetWrapper(string objectName, string variableName, object parameter)
		{
			_cSharpScriptUnmanagedWrapper.VarHandlerSet(objectName, variableName, parameter);
		}

		private object FunctionHandlerWrapper(string objectName, string variableName, object[] parameter)
		{
			return _cSharpScriptUnmanagedWrapper.FunctionHandler(objectName, variableName, parameter);
		}

		private void ErrorHandlerWrapper(string lineText, int line, int position, string errorMessage)
		{
			_cSharpScriptUnmanagedWrapper.ErrorHandler(lineText, line, position, errorMessage);
		}
	}

	/// <summary>
	/// The host's side of the wrapper (in place of the native host's struct): the callbacks it
	/// registered, tried in order; the first result other than null is the answer.
	/// </summary>
	public class CSharpScriptUnmanagedWrapper : MarshalByRefObject
	{
		public readonly List<VarHandlerGet> VarHandlerGets = new List<VarHandlerGet>();
		public readonly List<VarHandlerSet> VarHandlerSets = new List<VarHandlerSet>();
		public readonly List<FunctionHandler> FunctionHandlers = new List<FunctionHandler>();
		public readonly List<ErrorHandler> ErrorHandlers = new List<ErrorHandler>();

		public int varHandlerGetCount { get { return VarHandlerGets.Count; } }
		public int varHandlerSetCount { get { return VarHandlerSets.Count; } }
		public int functionHandlerCount { get { return FunctionHandlers.Count; } }

		public override object InitializeLifetimeService()
		{
			return null;
		}

		public object VarHandlerGet(string objectName, string variableName)
		{
			foreach (VarHandlerGet handler in VarHandlerGets)
			{
				object result = handler(objectName, variableName);
				if (result != null) return result;
			}
			return null;
		}

		public void VarHandlerSet(string objectName, string variableName, object parameter)
		{
			VarHandlerSets.ForEach(handler => handler(objectName, variableName, parameter));
		}

		public object FunctionHandler(string objectName, string variableName, object[] parameter)
		{
			foreach (FunctionHandler handler in FunctionHandlers)
			{
				object result = handler(objectName, variableName, parameter);
				if (result != null) return result;
			}
			return null;
		}

		public void ErrorHandler(string lineText, int line, int position, string errorMessage)
		{
			ErrorHandlers.ForEach(handler => handler(lineText, line, position, errorMessage));
		}
	}

	/// <summary>
	/// The native VARIANT that VariantToObject reads; only its address is used.
	/// </summary>
	internal struct tagVARIANT
	{
	}
}
