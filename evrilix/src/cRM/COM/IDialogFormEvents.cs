/*
 * Declares a two-value enum with fixed values 0 and 1, and a dispatch-only COM interface matched
 * by its GUID whose two callbacks, DispId 1 and 2, each receive a BSTR name.
 */
using System;
using System.Runtime.InteropServices;

namespace evrilix.cRM.COM
{
    public enum EApplicationStartType
    {
        GetActiveobject = 0,
        CreateAlwaysNewInstance = 1
    }

    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable), Guid("BFADB1E0-FEEE-492E-B1DA-F5749AE96BD0"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    internal interface IDialogFormEvents
    {
        [PreserveSig]
        [DispId(1)]
        void ExecuteFct([In][MarshalAs(UnmanagedType.BStr)] string name);
        [PreserveSig]
        [DispId(2)]
        void TimerEvent([In][MarshalAs(UnmanagedType.BStr)] string name);
    }
}
