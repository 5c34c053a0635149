/*
 * Wraps a native query asking whether an object may be loaded. Load type and object type are
 * copied at construction, the subtype is read from its native variant on each access, and
 * SuppressLoading holds the handler's answer.
 */
using System;
using System.ComponentModel;
using System.Runtime.InteropServices; 
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class QueryObjectLoadAllowedEventArgs : EventArgs
    {
        private LlQueryObjectAllowedData _data;
        
        public LlProjectLoadType LoadType { get; private set; }

        public LlQueryObjectAllowedTypes ObjectType { get; private set; }

        public string ObjectSubType
        {
            get
            {
                // Returns null when the variant does not hold a string.
                return new NativeVariantWrapper(_data.ObjectSubType).Object as string;
            }
        }

        public bool SuppressLoading
        {
            get; set; 
        }

        internal QueryObjectLoadAllowedEventArgs(IntPtr pLlQueryObjectAllowed)
        {
            _data = (LlQueryObjectAllowedData)Marshal.PtrToStructure(pLlQueryObjectAllowed, typeof(LlQueryObjectAllowedData));
            LoadType = _data.LoadType;
            ObjectType = _data.ObjectType;
        }      
    }
}
