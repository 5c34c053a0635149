// Interfaces between the engine and the wrapper's file repository adapter (LlCoreRepository).
using System;
using System.Runtime.InteropServices;

namespace evrilix.ListLabel23.Repository
{
	/// <summary>
	/// With PreserveSig, every method returns its HRESULT as an int instead of throwing. Native
	/// callers bind by this GUID and by method order, so neither may change.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("EC59A021-8D18-4A26-8E6C-ED136A3DC5D3")]
	internal interface ILlRepository
	{
		[PreserveSig] int DefineItems([In] IntPtr debugSink, ILLRepositoryItemSink itemsListSink);
		[PreserveSig] int Delete([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id);
		/// <summary>
		/// infoType crosses as a 4-byte unsigned value, and info is an in/out object, marshaled as
		/// a VARIANT, that the implementation may replace.
		/// </summary>
		[PreserveSig] int GetInfo([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In, MarshalAs(UnmanagedType.U4)] RepositoryItemInfo infoType, [In, Out] ref object info);
		[PreserveSig] int Load([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In] IntPtr nativeStreamPtr);
		[PreserveSig] int Save([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id, [In, MarshalAs(UnmanagedType.LPWStr)] string type, [In, MarshalAs(UnmanagedType.LPWStr)] string importUserData, [In] IntPtr nativeStreamPtr, [In, MarshalAs(UnmanagedType.LPWStr)] string itemDescriptor);
		[PreserveSig] int AbortLoad([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id);
		[PreserveSig] int Lock([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id);
		[PreserveSig] int Unlock([In] IntPtr debugSink, [In, MarshalAs(UnmanagedType.LPWStr)] string id);
	}

	/// <summary>
	/// Without PreserveSig, an exception thrown by a managed DefineItem goes back to native code as
	/// a failing HRESULT.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("EC59A022-8D18-4A26-8E6C-ED136A3DC5D3")]
	internal interface ILLRepositoryItemSink
	{
		void DefineItem([MarshalAs(UnmanagedType.LPWStr)] string id, [MarshalAs(UnmanagedType.LPWStr)] string descriptor);
	}
}
