using System;
using System.Runtime.InteropServices;
using evrilix.ListLabel23;

namespace evrilix.ListLabel23.DesignerExtensions
{
	/// <summary>
	/// Determines, whether a parameter of function should be editable only or have a full dialog.
	/// </summary>
	internal enum DesignerPropertyType
	{
		/// <summary>
		/// Specifies that a function parameter holds a boolean set as checkboxes.
		/// </summary>
		Boolean			=		0,
		/// <summary>
		/// Specifies that a function parameter holds a text property.
		/// </summary>
		Text			=		1,
		/// <summary>
		/// Specifies that a function parameter holds a numeric property.
		/// </summary>
		Numeric			=		2,
		/// <summary>
		/// Specifies that a function parameter with multiple values should be chosen using a combo box.
		/// </summary>
		Dictionary		=		3,
		/// <summary>
		/// Specifies that a property must be a valid value specified in Unit.
		/// </summary>
		Unit			=		4,
		/// <summary>
		/// Specifies that a function parameter holds a percentage value.
		/// </summary>
		Percentage	=		5,
		/// <summary>
		/// Specifies that a function parameter holds a numeric value for font size in points.
		/// </summary>
		PointSize	=		6,
		/// <summary>
		/// Specifies that a function parameter holds a numeric value that represents an RGB color.
		/// </summary>
		Color			=		7,
		/// <summary>
		/// Specifies that a function parameter holds the name of a font.
		/// </summary>
		Font			=		8,
		// From here on, the function parameter results in its own dialogs
		/// <summary>
		/// Specifies that a function parameter should be chosen in a separate dialog (i.e. Constraint).
		/// </summary>
		DialogBased		=		9
	}

	/// <summary>
	/// Types of truth values translation.
	/// </summary>
	public enum BoolDesignerPropertyType
	{
		/// <summary>
		/// The parameter is translated as 1 or 0 (Yes/No).
		/// </summary>
		YesNo,
		/// <summary>
		/// The parameter is translated as True or False.
		/// </summary>
		TrueFalse
	}

	/// <summary>
	/// Enumerator for Designer functions. See List &amp; Label Help Authoring for details about functions.
	/// </summary>
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("3cbae4e6-8880-11d2-96a3-0060086fefd5")]
	public interface IDesignerFunctionEnumeration
	{
		/// <summary>
		/// Returns an HRESULT instead of throwing, because PreserveSig keeps the COM signature as
		/// declared; count receives how many of the requested size entries were actually handed
		/// back.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int Next(int size, [MarshalAs(UnmanagedType.IUnknown)] out object functions,
			out int count);

		/// <summary>
		/// Advances the enumeration by value entries without returning them; the result is an
		/// HRESULT.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int Skip(int value);

		/// <summary>
		/// Rewinds the enumeration so that the next call to Next starts from the first function
		/// again.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int Reset();

		/// <summary>
		/// Unlike the other members this returns an interface rather than an int, so it carries no
		/// HRESULT even though PreserveSig is set.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		IDesignerFunctionEnumeration Clone();
	}

	/// <summary>
	/// Function interface for adding Designer functions. See List &amp; Label Help Authoring for details about functions.
	/// </summary>
	[ComVisible(true)]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	[Guid("3cbae4e7-8880-11d2-96a3-0060086fefd5")]
	public interface IDesignerFunction
	{
		/// <summary>
		/// Receives the job handle and base pointer as 32-bit ints, so the native side is expected
		/// to pass values that fit into int.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int SetLLJob(int hLLJob, int pLLBase);

		/// <summary>
		/// Option numbers and values are plain ints passed through COM; the result is an HRESULT,
		/// not an exception.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int SetOption(int nOption, int nValue);

		/// <summary>
		/// The value is only meaningful when the returned HRESULT reports success.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetOption(int nOption, out int pnValue);

		/// <summary>
		/// Strings come back as out parameters so that the HRESULT can stay the return value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetName(out string pbsName);

		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetDescr(out string pbsDescr);

		/// <summary>
		/// Returns the group names this function is listed under; GetGroupDescr is then asked for
		/// the text of each group.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetGroups(out string pbsGroups);

		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetGroupDescr(
		 string bsGroup,
		  out string pbsDescr);

		/// <summary>
		/// Minimum and maximum number of arguments; CheckSyntax and Execute take at most four,
		/// matching VarArg1 to VarArg4.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetParaCount(
		 out int pnMinParas,
		  out int pnMaxParas);

		/// <summary>
		/// Result type first, then one type per argument slot; slots beyond the declared maximum
		/// still have to be filled because all five are out parameters.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetParaTypes(
		 out int pnTypeRes,
		  out int pnTypeArg1,
		  out int pnTypeArg2,
		  out int pnTypeArg3,
		  out int pnTypeArg4);

		/// <summary>
		/// pbsError and pnDecs are ref, so the caller supplies values that the function may
		/// overwrite; nArgs tells how many of the four VarArg slots are in use.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int CheckSyntax(
		 ref string pbsError,
		  out int pnTypeRes,
		  out int pnTypeResLL,
		  ref int pnDecs,
		  int nArgs,
		  object VarArg1,
		  object VarArg2,
		  object VarArg3,
		  object VarArg4);

		/// <summary>
		/// Same argument layout as CheckSyntax; the result value is only meaningful when the
		/// returned HRESULT reports success.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int Execute(
		 out object pVarRes,
		  out int pnTypeRes,
		  out int pnTypeResLL,
		  ref int pnDecs,
		  int nArgs,
		  object VarArg1,
		  object VarArg2,
		  object VarArg3,
		  object VarArg4);

		/// <summary>
		/// Lets the function stay registered while being hidden from the designer's function list.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetVisibleFlag(
		 out bool pbVisible);

		/// <summary>
		/// nPara selects the parameter; pbsTabbedList returns a list of values whose entries are
		/// separated by tabs.
		/// </summary>
		[return: MarshalAs(UnmanagedType.Error)]
		[PreserveSig]
		int GetParaValueHint(
		 int nPara,
		  out string pbsHint,
			out string pbsTabbedList);
	}
}
