/*
 * Exposes a native file-name replacement query to handlers. Load type and item type are copied
 * once at construction, while the identifier and the path are read from their native variants on
 * every access. Writing the path saves it back and marks it as changed.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class QueryFileNameReplacementEventArgs : EventArgs
    {
        private LlQueryFileNameReplacementData _data;
        
        public LlProjectLoadType LoadType { get; private set; }

        public string ObjectIdentifier
        {
            get
            {
                return new NativeVariantWrapper(_data.ItemIdentifier).Object as string;
            }
        }

        public LlItemPathReplaceFileType ItemType { get; private set; }

        public string FilepathOrRepositoryId
        {
            get
            {
                return new NativeVariantWrapper(_data.ItemPath).Object as string;
            }
            set
            {
                var wrapper = new NativeVariantWrapper(_data.ItemPath) {Object = value};
                // SaveValue writes the new string into the native variant; the flag set next lets
                // internal code tell whether a handler supplied a replacement.
                wrapper.SaveValue();
                HasModifiedFilepathOrRepositoryId = true;
            }
        }

        internal bool HasModifiedFilepathOrRepositoryId { get; private set; }

        internal QueryFileNameReplacementEventArgs(IntPtr pLlQueryFileNameReplacementArgs)
        {
            _data = (LlQueryFileNameReplacementData)Marshal.PtrToStructure(pLlQueryFileNameReplacementArgs, typeof(LlQueryFileNameReplacementData));
            LoadType = _data.LoadType;
            ItemType = _data.ItemType;
        }        
    }


}
