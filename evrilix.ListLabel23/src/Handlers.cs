// Handler delegates of the ListLabel events.
using System;

namespace evrilix.ListLabel23
{
	/// <summary>
	/// Every delegate here follows the sender-plus-arguments event pattern. The four AutoDefine
	/// delegates receive argument types whose settable members (such as Name or Suppress) let a
	/// handler change or skip an element.
	/// </summary>
	public delegate void AutoDefineDataItemHandler(object sender, AutoDefineDataItemEventArgs e);
	public delegate void AutoDefineElementHandler(object sender, AutoDefineElementEventArgs e);
	public delegate void AutoDefineNewLineHandler(object sender, AutoDefineNewLineEventArgs e);
	public delegate void AutoDefineNewPageHandler(object sender, AutoDefineNewPageEventArgs e);
	/// <summary>
	/// These three delegates each receive their own copy of the same LlPrinter struct type,
	/// differing only in the argument class that wraps it.
	/// </summary>
	public delegate void ChangeDCPropertiesCreateHandler(object sender, ChangeDCPropertiesCreateEventArgs e);
	public delegate void ChangeDCPropertiesDocHandler(object sender, ChangeDCPropertiesDocEventArgs e);
	public delegate void ChangeDCPropertiesPageHandler(object sender, ChangeDCPropertiesPageEventArgs e);
	public delegate void CheckFunctionSyntaxHandler(object sender, CheckFunctionSyntaxEventArgs e);
	public delegate void CreateDesignerObjectHandler(object sender, CreateDesignerObjectEventArgs e);
	/// <summary>
	/// DefineFields and DefineVariables share DefineElementsEventArgs, so a single method can be
	/// attached to both events.
	/// </summary>
	public delegate void DefineFieldsHandler(object sender, DefineElementsEventArgs e);
	/// <summary>
	/// DefinePrintOptions and FailsFilter take plain EventArgs, so their handlers receive no event
	/// data.
	/// </summary>
	public delegate void DefinePrintOptionsHandler(object sender, EventArgs e);
	public delegate void DefineVariablesHandler(object sender, DefineElementsEventArgs e);
	public delegate void DesignerPrintJobHandler(object sender, DesignerPrintJobEventArgs e);
	public delegate void DrawDesignerObjectHandler(object sender, DrawDesignerObjectEventArgs e);
	/// <summary>
	/// The argument types of these drawing delegates derive from DrawCallbackEventArgs. Calling
	/// Dispose on them releases the Graphics created on first access.
	/// </summary>
	public delegate void DrawObjectHandler(object sender, DrawObjectEventArgs e);
	public delegate void DrawPageHandler(object sender, DrawPageEventArgs e);
	public delegate void DrawProjectHandler(object sender, DrawProjectEventArgs e);
	public delegate void DrawTableFieldHandler(object sender, DrawTableFieldEventArgs e);
	public delegate void DrawTableLineHandler(object sender, DrawTableLineEventArgs e);
	public delegate void DrawUserObjectHandler(object sender, DrawUserObjectEventArgs e);
	public delegate void EditDesignerObjectHandler(object sender, EditDesignerObjectEventArgs e);
	public delegate void EditUserObjectHandler(object sender, EditUserObjectEventArgs e);
	public delegate void EnableMenuHandler(object sender, EnableMenuEventArgs e);
	public delegate void EvaluateFunctionHandler(object sender, EvaluateFunctionEventArgs e);
	public delegate void EvaluateHandler(object sender, EvaluateEventArgs e);
	public delegate void ExpressionErrorHandler(object sender, ExpressionErrorEventArgs e);
	public delegate void FailsFilterHandler(object sender, EventArgs e);
	public delegate void GetFieldHeightInformationHandler(object sender, GetFieldHeightInformationEventArgs e);
	/// <summary>
	/// A HostPrinter handler reports its result through ResultValue, which otherwise stays 0.
	/// </summary>
	public delegate void HostPrinterHandler(object sender, HostPrinterEventArgs e);
	public delegate void InfoMeterHandler(object sender, InfoMeterEventArgs e);
}
