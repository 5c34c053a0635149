/*
 * Defines a component that offers a custom report function to the host through IDesignerFunction.
 * The host queries name, description, parameter counts and types, and the component answers from
 * its designer properties. CheckSyntax and Execute wrap the host's arguments in event args, raise
 * CheckFunctionSyntax or EvaluateFunction, and copy the handler's results back into out
 * parameters. Bitmap results are written to temp files, cached by argument text, and deleted in
 * CleanUp. GetDescr loads localized type names with the job handle that SetLLJob stores.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using System.Collections.Specialized;

using System.Diagnostics;
using System.Runtime.InteropServices;

using evrilix.ListLabel23.DesignerExtensions;

namespace evrilix.ListLabel23 {

	[CLSCompliant(true)]
	[ComVisible(true)]
	[DefaultProperty("FunctionName")]
	[DefaultEvent("EvaluateFunction")]
	[ToolboxItem(false)]
	[ToolboxBitmap(typeof(resfinder), "evrilix.ListLabel23.ListLabel.bmp")]
	[DesignTimeVisible(true)]
	[DebuggerDisplay("Custom List & Label Function ( {FunctionName} )")]
	public sealed class DesignerFunction : Component, IDesignerFunction {

		#region Additional Properties

		[DefaultValue("")]
		[Description("Name of the designer function")]
		[Category("Designer")]
		public string FunctionName { get; set; }

		[DefaultValue("")]
		[Description("Description of the designer function")]
		[Category("Designer")]
		public string Description { get; set; }

		[DefaultValue("")]
		[Description("Name of the designer function group")]
		[Category("Designer")]
		public string GroupName { get; set; }

		[DefaultValue(true)]
		[Description("Determines whether the function is visible or hidden")]
		[Category("Designer")]
		public bool Visible { get; set; }

		[DefaultValue(false)]
		[Description("Determines whether the function is constant for constant data. Important if it is used in a filter.")]
		[Category("Designer")]
		public bool IsConstantForConstantData { get; set; }

		#endregion

		#region Parameter

		/// <summary>
		/// Constructor
		/// </summary>
		public DesignerFunction() {
			// Each parameter starts with type All and a numbered default description. ResultType
			// is also All.
			Parameter1 = new DesignerFunctionParameter("Parameter 1");
			Parameter2 = new DesignerFunctionParameter("Parameter 2");
			Parameter3 = new DesignerFunctionParameter("Parameter 3");
			Parameter4 = new DesignerFunctionParameter("Parameter 4");
			ResultType = LlParamType.All;

			// These start values match the DefaultValue attributes, so the forms designer does not
			// serialize untouched properties.
			FunctionName = Description = GroupName = string.Empty;
			Visible = true;

			// Maps argument text to the temp file already written for a Bitmap result.
			_funcBitmapResultCache = new Dictionary<string, FunctionBitmapResultCache>();
		}

		/// <summary>
		/// Called when designer is deactivated
		/// </summary>
		public void CleanUp() {

			try {
				// Each cached pVarRes is a temp file path created in Execute. A thrown exception
				// is logged, and the cache is cleared regardless.
				foreach (var funcBitmapResultCache in _funcBitmapResultCache) {

					File.Delete(funcBitmapResultCache.Value.pVarRes.ToString());
				}
			}
			catch (Exception e) {
				LoggingHelper.LogExceptionDetails(e);
			}
			_funcBitmapResultCache.Clear();
		}

		[DefaultValue(0)]
		[Description("Minimal count of parameters")]
		[Category("Parameters")]
		public int MinimalParameters {
			get {
				return _minimalParameters;
			}
			set {
				// Accepted values are 0 through 4 inclusive, one per Parameter property.
				// MaximumParameters uses the same check.
				if (value < 0 || value > 4) {
					throw new LL_Parameter_Exception("MinimalParameters must be greater or equal than 0 and smaller than 4");
				}
				_minimalParameters = value;
			}
		}
		private int _minimalParameters;

		[DefaultValue(0)]
		[Description("Maximum count of parameters")]
		[Category("Parameters")]
		public int MaximumParameters {
			get {
				return _maximumParameters;
			}
			set {
				if (value < 0 || value > 4) {
					throw new LL_Parameter_Exception("MaximumParameters must be greater or equal than 0 and smaller than 4");
				}
				_maximumParameters = value;
			}
		}
		private int _maximumParameters;

		[Description("First function parameter")]
		[Category("Parameters")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerFunctionParameter Parameter1 { get; set; }

		[Description("Second function parameter")]
		[Category("Parameters")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerFunctionParameter Parameter2 { get; set; }

		[Description("Third function parameter")]
		[Category("Parameters")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerFunctionParameter Parameter3 { get; set; }

		[Description("Fourth function parameter")]
		[Category("Parameters")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		public DesignerFunctionParameter Parameter4 { get; set; }

		[DefaultValue(LlParamType.All)]
		[Description("Type of the result value")]
		[Category("Parameters")]
		public LlParamType ResultType { get; set;}

		#endregion

		#region Events

		[Description("Event to evaluate the custom designer functions")]
		[Browsable(true)]
		public event EvaluateFunctionHandler EvaluateFunction;

		/// <summary>
		/// With no subscriber the event args keep their constructor values. Execute then returns a
		/// null ResultValue as an empty string.
		/// </summary>
		void OnEvaluateFunction(EvaluateFunctionEventArgs e) {
			if (EvaluateFunction != null) {
				EvaluateFunction(this, e);
			}
		}

		[Description("Syntax check before evaluating the custom designer functions")]
		[Browsable(true)]
		public event CheckFunctionSyntaxHandler CheckFunctionSyntax;

		void OnCheckFunctionSyntax(CheckFunctionSyntaxEventArgs e) {
			if (CheckFunctionSyntax != null) {
				CheckFunctionSyntax(this, e);
			}
		}

		[Description("Provide auto complete values for function parameters")]
		[Browsable(true)]
		public event ParameterAutoCompleteHandler ParameterAutoComplete;

		void OnParameterAutoComplete(ParameterAutoCompleteEventArgs e) {
			if (ParameterAutoComplete != null) {
				ParameterAutoComplete(this, e);
			}
		}

		#endregion

		#region Export Information

		/// <summary>
		/// Only written, by SetOption when the host passes the Language option.
		/// </summary>
		private LlLanguage Language;

		/// <summary>
		/// Keeps the job handle so GetParameterTypeText can load strings. Like every interface
		/// method here, it returns 0.
		/// </summary>
		int IDesignerFunction.SetLLJob(int hLLJob, int pLLBase) {
			_hJob = hLLJob;
			return 0;
		}

		int IDesignerFunction.SetOption(int nOption, int nValue) {
			if (nOption == (int)DesignerFunctionOptions.Language) {
				Language = (LlLanguage)nValue;
			}
			return 0;
		}

		/// <summary>
		/// Reports 1 or 0 for the IsConstantForConstantData option and 0 for any other option
		/// number.
		/// </summary>
		int IDesignerFunction.GetOption(int nOption, out int pnValue) {
			if (nOption == (int)DesignerFunctionOptions.IsConstantForConstantData) {
				pnValue = IsConstantForConstantData ? 1 : 0;
			}
			else {
				pnValue = 0;
			}

			return 0;
		}

		int IDesignerFunction.GetName(out string pbsName) {
			pbsName = FunctionName;
			return 0;
		}

		/// <summary>
		/// Builds "Name(params)\tresult\tDescription", with braces around type names and brackets
		/// around optional parameters. Example with Min 1, Max 3, types String, Double, All and
		/// loaded names S, D, A: parameter 1 is required, giving "{S}". Parameter 2 opens "[,{D}"
		/// and parameter 3 opens "[,{A}". Two closing brackets then yield "{S}[,{D}[,{A}]]".
		/// </summary>
		int IDesignerFunction.GetDescr(out string pbsDescr) {
			string strResult = string.Format("{{{0}}}", GetParameterTypeText(ResultType));
			string strParams = string.Empty;
			// Counts the optional parameters; each one opened a '[' that is closed in one run
			// below.
			int nMyMinParameters = 0;
			if (MaximumParameters >= 1) {
				if (MinimalParameters < 1) {
					strParams += string.Format("[{{{0}}}", GetParameterTypeText(Parameter1.Type));
					nMyMinParameters++;
				}
				else {
					strParams += string.Format("{{{0}}}", GetParameterTypeText(Parameter1.Type));
				}
			}
			if (MaximumParameters >= 2) {
				if (MinimalParameters < 2) {
					strParams += string.Format("[,{{{0}}}", GetParameterTypeText(Parameter2.Type));
					nMyMinParameters++;
				}
				else {
					strParams += string.Format(",{{{0}}}", GetParameterTypeText(Parameter2.Type));
				}
			}
			if (MaximumParameters >= 3) {
				if (MinimalParameters < 3) {
					strParams += string.Format("[,{{{0}}}", GetParameterTypeText(Parameter3.Type));
					nMyMinParameters++;
				}
				else {
					strParams += string.Format(",{{{0}}}", GetParameterTypeText(Parameter3.Type));
				}
			}
			if (MaximumParameters >= 4) {
				if (MinimalParameters < 4) {
					strParams += string.Format("[,{{{0}}}", GetParameterTypeText(Parameter4.Type));
					nMyMinParameters++;
				}
				else {
					strParams += string.Format(",{{{0}}}", GetParameterTypeText(Parameter4.Type));
				}
			}
			strParams += new string(']', nMyMinParameters);

			pbsDescr = string.Format("{0}({1})\t{2}\t{3}", FunctionName, strParams, strResult, Description);
			return 0;
		}

		/// <summary>
		/// Loads a localized name for each type on every call. If all bits of All are set, only the
		/// "any" text is returned. Otherwise each enum value whose bits are all present in type
		/// contributes its name in enum order. Example: Double|String gives "D|S", using the loaded
		/// names.
		/// </summary>
		private string GetParameterTypeText(LlParamType type) {

			Dictionary<LlParamType, string> resTable = new DictionaryBuilder<LlParamType, string>()
				.Add(LlParamType.All, LlCore.LoadString(_hJob, (int)LlStringsConstants.Any))
				.Add(LlParamType.Double, LlCore.LoadString(_hJob, (int)LlStringsConstants.Double))
				.Add(LlParamType.Date, LlCore.LoadString(_hJob, (int)LlStringsConstants.Date))
				.Add(LlParamType.String, LlCore.LoadString(_hJob, (int)LlStringsConstants.String))
				.Add(LlParamType.Bool, LlCore.LoadString(_hJob, (int)LlStringsConstants.DesignerFunctionBool))
				.Add(LlParamType.Drawing, LlCore.LoadString(_hJob, (int)LlStringsConstants.Drawing))
				.Add(LlParamType.Barcode, LlCore.LoadString(_hJob, (int)LlStringsConstants.Barcode))
				.Build();

			if ((type & LlParamType.All) == LlParamType.All) {
				return resTable[LlParamType.All];
			}

			List<string> resList = new List<string>();

			foreach (LlParamType item in Enum.GetValues(typeof(LlParamType))) {
				if ((type & item) == item) {
					resList.Add(resTable[item]);
				}
			}

			// Returned when no listed flag matches the given type.
			if (resList.Count == 0) {
				return string.Empty;
			}

			return string.Join("|", resList.ToArray());
		}

		int IDesignerFunction.GetGroups(out string pbsGroups) {
			pbsGroups = GroupName;
			return 0;
		}

		/// <summary>
		/// The group asked for is ignored; the single GroupName is returned as its description.
		/// </summary>
		int IDesignerFunction.GetGroupDescr(string bsGroup, out string pbsDescr) {
			pbsDescr = GroupName;
			return 0;
		}

		int IDesignerFunction.GetParaCount(out int pnMinParas, out int pnMaxParas) {
			pnMinParas = MinimalParameters;
			pnMaxParas = MaximumParameters;
			return 0;
		}

		int IDesignerFunction.GetParaTypes(out int pnTypeRes, out int pnTypeArg1, out int pnTypeArg2, out int pnTypeArg3, out int pnTypeArg4) {
			pnTypeRes = (int)ResultType;
			pnTypeArg1 = (int)Parameter1.Type;
			pnTypeArg2 = (int)Parameter2.Type;
			pnTypeArg3 = (int)Parameter3.Type;
			pnTypeArg4 = (int)Parameter4.Type;
			return 0;
		}

		/// <summary>
		/// The handler may change IsValid, ErrorText, ResultType and DecimalPositions. When
		/// invalid, the error text goes back with result type -1. The LL field type is still
		/// derived from e.ResultType in both cases.
		/// </summary>
		int IDesignerFunction.CheckSyntax(ref string pbsError, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4) {
			CheckFunctionSyntaxEventArgs e = new CheckFunctionSyntaxEventArgs(ResultType, pnDecs, nArgs, VarArg1, VarArg2, VarArg3, VarArg4, FunctionName);
			OnCheckFunctionSyntax(e);
			pbsError = e.IsValid ? null : e.ErrorText;
			pnTypeRes = e.IsValid ? (int)e.ResultType : -1;
			pnTypeResLL = (int)GetLlFieldTypeFromParamType(e.ResultType);
			pnDecs = e.DecimalPositions;

			return 0;
		}

		int IDesignerFunction.Execute(out object pVarRes, out int pnTypeRes, out int pnTypeResLL, ref int pnDecs, int nArgs, object VarArg1, object VarArg2, object VarArg3, object VarArg4) {

			// pnDecs arrives as the host's value and reaches the handler as DecimalPositions.
			EvaluateFunctionEventArgs e = new EvaluateFunctionEventArgs(ResultType, pnDecs, nArgs, VarArg1, VarArg2, VarArg3, VarArg4, FunctionName);

			// Fire evaluation event
			OnEvaluateFunction(e);

			// Bool, Date and Double results pass through as objects, with null becoming an empty
			// string. A Bitmap Drawing result becomes a temp file path. Every other result is
			// converted with ToString.
			switch (e.ResultType)
			{
				case LlParamType.Bool:
				case LlParamType.Date:
				case LlParamType.Double:
					pVarRes = e.ResultValue == null ? string.Empty : e.ResultValue;
					break;
				case LlParamType.Drawing:
					if (e.ResultValue is Bitmap)
					{
						// The key joins the string forms of all four arguments with underscores,
						// using empty text for null. Arguments "a", null, 3, null give "a__3_".
						string hashKey = string.Format("{0}_{1}_{2}_{3}",
							VarArg1 != null ? VarArg1.ToString() : string.Empty,
							VarArg2 != null ? VarArg2.ToString() : string.Empty,
							VarArg3 != null ? VarArg3.ToString() : string.Empty,
							VarArg4 != null ? VarArg4.ToString() : string.Empty);

						// The handler has already run for this call; a hit only avoids writing
						// another file. After the switch, the type and decimals are set again from
						// the current event args.
						if (_funcBitmapResultCache.ContainsKey(hashKey))
						{
							pVarRes = _funcBitmapResultCache[hashKey].pVarRes;
							pnTypeRes = (int)_funcBitmapResultCache[hashKey].e.ResultType;
							pnTypeResLL = (int)GetLlFieldTypeFromParamType(_funcBitmapResultCache[hashKey].e.ResultType);
							pnDecs = _funcBitmapResultCache[hashKey].e.DecimalPositions;
							break;
						}

						// Asks LlCore for a temp file name with prefix "DF_" and extension ".tmp",
						// then saves the bitmap there.
						string strTempFile = LlCore.LlGetTempFileName("DF_", ".tmp", 0);

						(e.ResultValue as Bitmap).Save(strTempFile);

						// The host receives the file path, not the bitmap.
						pVarRes = strTempFile;

						// The entry keeps the path for later hits with the same arguments and for
						// deletion in CleanUp.
						_funcBitmapResultCache.Add(hashKey, new FunctionBitmapResultCache()
						{
							e = e,
							pVarRes = pVarRes
						});
					}
					else
					{
						pVarRes = e.ResultValue == null ? string.Empty : e.ResultValue.ToString();
					}
					break;

				default:
					pVarRes = e.ResultValue == null ? string.Empty : e.ResultValue.ToString();
					break;
			}

			// Every branch ends here, so the reported type and decimals always come from the
			// handler's event args.
			pnTypeRes = (int)e.ResultType;
			pnTypeResLL = (int)GetLlFieldTypeFromParamType(e.ResultType);
			pnDecs = e.DecimalPositions;

			return 0;
		}

		/// <summary>
		/// Maps Barcode, Drawing, Bool, Date and Double to their field types. String, All and any
		/// combined flags fall through to Text.
		/// </summary>
		private static LlFieldType GetLlFieldTypeFromParamType(LlParamType type) {
			switch (type) {
				case LlParamType.Barcode:
					return LlFieldType.Barcode;
				case LlParamType.Drawing:
					return LlFieldType.Drawing;
				case LlParamType.Bool:
					return LlFieldType.Boolean;
				case LlParamType.Date:
					return LlFieldType.Date;
				case LlParamType.Double:
					return LlFieldType.Numeric;
				default:
					break;
			}

			return LlFieldType.Text;
		}

		int IDesignerFunction.GetVisibleFlag(out bool pbVisible) {
			pbVisible = Visible;
			return 0;
		}

		int IDesignerFunction.GetParaValueHint(int nPara, out string pbsHint, out string pbsTabbedList) {

			pbsHint = string.Empty;
			// Indexes 0 to 3 select the description of Parameter1 to Parameter4. Other indexes
			// give an empty hint, but the auto-complete event still fires.
			if (nPara >= 0 && nPara <= 3) {

				string[] descriptions = new[] {
					Parameter1.Description,
					Parameter2.Description,
					Parameter3.Description,
					Parameter4.Description
				};

				pbsHint = descriptions[nPara];
			}

			ParameterAutoCompleteEventArgs autoCompleteEvent = new ParameterAutoCompleteEventArgs(nPara);
			
			OnParameterAutoComplete(autoCompleteEvent);

			// Joins the handler's values with tabs: "A","B" becomes "A\tB", and no values give "".
			pbsTabbedList = string.Join("\t", (string[])ArrayList.Adapter(autoCompleteEvent.Values).ToArray(typeof(string)));
			return 0;
		}

		/// <summary>
		/// Pairs the event args of the call that wrote the file with the resulting path.
		/// </summary>
		private struct FunctionBitmapResultCache {

			public EvaluateFunctionEventArgs e;
			public object pVarRes;
		}
		
		private Dictionary<string, FunctionBitmapResultCache> _funcBitmapResultCache;
		/// <summary>
		/// Zero until SetLLJob is called.
		/// </summary>
		private int _hJob;

		#endregion
	}







	/// <summary>
	/// Holds one parameter's type flags and hint text. Content serialization on the Parameter
	/// properties writes these members into the existing instances.
	/// </summary>
	public class DesignerFunctionParameter {

		public DesignerFunctionParameter() {
			Type = LlParamType.All;
			Description = string.Empty;
		}

		public DesignerFunctionParameter(string description) {
			Type = LlParamType.All;
			Description = description;
		}

		[DefaultValue(LlParamType.All)]
		[Description("Type of the parameter")]
		public LlParamType Type { get; set; }

		[DefaultValue("")]
		[Description("Description of the parameter")]
		public string Description { get; set; }
	}
	
	/// <summary>
	/// ResultType, DecimalPositions and ResultValue are the settable outputs that Execute reads
	/// back. Parameters holds the host's argument count, and the four Parameter values are the raw
	/// arguments.
	/// </summary>
	[DebuggerDisplay("{ResultType} {FunctionName}({Parameter1}, {Parameter2}, {Parameter3}, {Parameter4})")]
	public class EvaluateFunctionEventArgs: EventArgs {

		public LlParamType ResultType { get; set; }

		public int DecimalPositions { get; set; }
		
		public int Parameters { get; private set; }

		public object Parameter1 { get; private set; }

		public object Parameter2 { get; private set; }

		public object Parameter3 { get; private set; }

		public object Parameter4 { get; private set; }

		public object ResultValue { get; set; }

		public string FunctionName { get; private set; }

		public EvaluateFunctionEventArgs(LlParamType resultType, int decimalPositions, int parameters, object parameter1, object parameter2, object parameter3, object parameter4, string functionName) {

			ResultType = resultType;
			DecimalPositions = decimalPositions;
			Parameters = parameters;
			Parameter1 = parameter1;
			Parameter2 = parameter2;
			Parameter3 = parameter3;
			Parameter4 = parameter4;
			FunctionName = functionName;
		}
	}

	/// <summary>
	/// Begins valid with empty error text, so a handler only needs to act on bad input.
	/// </summary>
	public class CheckFunctionSyntaxEventArgs : EvaluateFunctionEventArgs {
	
		public bool IsValid { get; set; }

		public string ErrorText { get; set; }

		public CheckFunctionSyntaxEventArgs(LlParamType resultType, int decimalPositions, int parameters, object parameter1, object parameter2, object parameter3, object parameter4, string functionName) :
			base(resultType, decimalPositions, parameters, parameter1, parameter2, parameter3, parameter4, functionName) {
			
			IsValid = true;
			ErrorText = string.Empty;
		}
	}

	/// <summary>
	/// ParameterIndex is the host's nPara as passed, zero-based for the four parameters.
	/// </summary>
	public class ParameterAutoCompleteEventArgs : EventArgs {
	
		public ParameterAutoCompleteEventArgs(int parameterIndex) {
			ParameterIndex = parameterIndex;
			Values = new StringCollection();
		}

		public int ParameterIndex { get; set; }

		/// <summary>
		/// Starts as a StringCollection, which accepts only strings. The string-array conversion in
		/// GetParaValueHint relies on that.
		/// </summary>
		public IList Values { get; private set; }
	}
}
