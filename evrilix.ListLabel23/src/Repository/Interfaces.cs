using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Runtime.CompilerServices;

namespace evrilix.ListLabel23.Repository
{
    /// <summary>
    /// Kinds of information about a repository item.
    /// </summary>
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public enum RepositoryItemInfo : int
    {
        /// <summary>
        /// The timestamp.
        /// </summary>
        Timestamp = 1,
        /// <summary>
        /// The access mode.
        /// </summary>
        ReadOnly = 2,
        /// <summary>
        /// The BLOB data.
        /// </summary>
        BLOBData = 3,
        /// <summary>
        /// Whether multithreaded operations are supported
        /// </summary>
        ThreadedAccess = 4
    }


    /// <summary>
    /// ILlRepositoryItemDescriptor COM interface.
    /// </summary>
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("EC59A020-8D18-4A26-8E6C-ED136A3DC5D3")]
    [Browsable(false), EditorBrowsable(EditorBrowsableState.Never)]
    public interface ILlRepositoryItemDescriptor
    {
        /// <summary>
        /// Returns the item type of the RepositoryItem.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetItemType(out Object type);
        /// <summary>
        /// Returns the UI description.
        /// </summary>
        /// <param name="lcid">The language</param>
        /// <param name="description">The description</param>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetUIDescription(int lcid, out Object description);
        /// <summary>
        /// Sets the UI description.
        /// </summary>
        /// <param name="lcid">The language</param>
        /// <param name="description">The description</param>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int SetUIDescription(int lcid, [MarshalAs(UnmanagedType.Struct)] Object description);
        /// <summary>
        /// Returns the BLOB descriptor.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetBLOB(out Object descriptor);
        /// <summary>
        /// Returns the Id of the parent item.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig)]
        [return: MarshalAs(UnmanagedType.Error)]
        int GetParentId(out Object description);
    }
}
