/*
 * Lets a host drive a CSharpScriptEngine. Configuration, host objects, methods and properties are
 * forwarded to the engine as they arrive. LoadScript then registers generic getter, setter and
 * function delegates, but only for categories in which the unmanaged peer reports handlers, and
 * then processes the code. Logger.ForceLogging is a static flag: EnableLogging sets it and each
 * LoadScript clears it. Dispose(true) disconnects the peer from remoting and drops the reference.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using evrilix.CSharpScript.Engine;
using evrilix.CSharpScript.Utilities;

namespace zaltaRix
{
	[Serializable]
	public partial class CSharpScriptManagedWrapper : IDisposable
	{
		/// <summary>
		/// Every forwarding method calls this without a null check, so it must be set before any of
		/// them runs.
		/// </summary>
		private CSharpScriptEngine _cSharpScript;
		/// <summary>
		/// Host-side peer owned by this instance; LoadScript reads its handler counts, so it must be
		/// non-null when LoadScript runs.
		/// </summary>
		private CSharpScriptUnmanagedWrapper _cSharpScriptUnmanagedWrapper = null;
		/// <summary>
		/// Passed to ProcessScript as its third argument on each LoadScript.
		/// </summary>
		public bool bIncludeDebugInformation = false;
		static bool _hasSetRemotingLeaseTime = false;

		#region special imported methods
		private unsafe object VariantToObject(tagVARIANT* pVariant)
		{
			// The raw pointer is reinterpreted as an IntPtr, and Marshal converts the native
			// VARIANT into a managed object.
			return Marshal.GetObjectForNativeVariant((IntPtr)pVariant);
		}
		private void ResetOneTimeVariables()
		{
			Logger.ForceLogging = false;
		}
		private unsafe void ReleaseUnmanagedWrapper()
		{
			var unmanagedWrapper = _cSharpScriptUnmanagedWrapper;
			if (unmanagedWrapper != null)
			{
				// Scripts holding a proxy to the peer lose it here.
				System.Runtime.Remoting.RemotingServices.Disconnect(unmanagedWrapper);
				// Clearing the field makes a second release a no-op. Afterwards
				// GetCSharpScriptUnmanagedWrapper returns null, and LoadScript cannot read the
				// peer's counts.
				_cSharpScriptUnmanagedWrapper = null;
			}
		}
		/// <summary>
		/// The peer is released only when disposing is true; there is no finalizer path that
		/// releases it.
		/// </summary>
		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
		{
			if (disposing)
			{
				ReleaseUnmanagedWrapper();
			}
		}

		public CSharpScriptUnmanagedWrapper GetCSharpScriptUnmanagedWrapper()
		{
			return _cSharpScriptUnmanagedWrapper;
		}
		public unsafe void LoadScript(string code)
		{
			// Each delegate is registered only when its count is nonzero. For example, counts of
			// 0, 0 and 2 register just the function handler.
			if (_cSharpScriptUnmanagedWrapper.varHandlerGetCount != 0)
			{
				_cSharpScript.AddDelegate(Constants.PARSER.GENERICGETTERNAME, new VarHandlerGet(VarHandlerGetWrapper));
			}
			if (_cSharpScriptUnmanagedWrapper.varHandlerSetCount != 0)
			{
				_cSharpScript.AddDelegate(Constants.PARSER.GENERICSETTERNAME, new VarHandlerSet(VarHandlerSetWrapper));
			}
			if (_cSharpScriptUnmanagedWrapper.functionHandlerCount != 0)
			{
				_cSharpScript.AddDelegate(Constants.PARSER.GENERICFUNCTIONNAME, new FunctionHandler(FunctionHandlerWrapper));
			}
			_cSharpScript.ProcessScript(code, false, bIncludeDebugInformation);
			// Forced logging therefore lasts for a single load, and the flag is static, so the
			// reset affects every instance.
			Logger.ForceLogging = false;
		}
		public void AbortExecution()
		{
			_cSharpScript.AbortExecution();
		}
		public void EnableLogging([MarshalAs(UnmanagedType.U1)] bool enableLogging)
		{
			Logger.ForceLogging = enableLogging;
		}
		public void InitializeDomain(uint domainID)
		{
			_cSharpScript.InitializeDomain(domainID);
		}
		public void ResetAppDomain()
		{
			_cSharpScript.ResetAppDomain();
		}
		#endregion

		#region wrappers

		public void AddConstantBOOL(string parentObjectName, string constantName, [MarshalAs(UnmanagedType.U1)] bool constantValue)
		{
			_cSharpScript.AddProperty(parentObjectName, constantName, constantValue, false);
		}
		public void AddErrorCallback()
		{
			_cSharpScript.AddErrorCallback(new ErrorHandler(ErrorHandlerWrapper));
		}
		public void AddHostObject(string objectName, object dispatch, ValueType processID)
		{
			// Convert.ToUInt32 throws OverflowException for a negative or too-large value, such as
			// an int of -1.
			_cSharpScript.AddHostObject(objectName, dispatch, Convert.ToUInt32(processID));
		}
		public void AddMethod(string parentObjectName, string methodName)
		{
			_cSharpScript.AddMethod(parentObjectName, methodName);
		}
		public void AddProperty(string parentObjectName, string propertyName, [MarshalAs(UnmanagedType.U1)] bool createSetter)
		{
			// Registers the property with a null value, unlike AddConstantBOOL, which supplies a
			// value and never creates a setter.
			_cSharpScript.AddProperty(parentObjectName, propertyName, null, createSetter);
		}
		public void SetOption(string optionName, string optionValue)
		{
			// Names are compared exactly, including case. Unrecognised names are ignored without
			// error.
			if (optionName == "evrilixCSharpScriptCacheDir")
			{
				Cache.CacheFileLocation = optionValue;
			}
			else if (optionName == "evrilixCSharpScriptCacheSize")
			{
				int cacheSize = 0;
				// A non-numeric value such as "abc" leaves CacheSize unchanged.
				if (int.TryParse(optionValue, out cacheSize))
				{
					Cache.CacheSize = cacheSize;
				}
			}
			else if (optionName == "evrilixCSharpScriptUseErrorCallback")
			{
				// Lower-casing accepts "TRUE" or "True". Any value other than true or false leaves
				// the setting as it was.
				if (optionValue.ToLower() == "true")
				{
					CSharpScriptEngine.UseErrorCallback = true;
				}
				else if (optionValue.ToLower() == "false")
				{
					CSharpScriptEngine.UseErrorCallback = false;
				}
			}
			else if (optionName == "AllowDebug")
			{
				if (optionValue.ToLower() == "true")
				{
					// AllowDebug is set on this instance's engine, whereas UseErrorCallback above
					// is static and shared by every engine.
					_cSharpScript.AllowDebug = true;
				}
				else if (optionValue.ToLower() == "false")
				{
					_cSharpScript.AllowDebug = false;
				}
			}
		}
		public void SkipAssemblyCopy([MarshalAs(UnmanagedType.U1)] bool skipCopy)
		{
			_cSharpScript.SkipAssemblyCopy(skipCopy);
		}

		#endregion

		#region IDisposable Interface

		public void Dispose()
		{
			// Do NOT change this code.  Put cleanup code in Dispose(bool disposing) above.
			Dispose(true);
			GC.SuppressFinalize(this);
		}
		#endregion
	};
}
