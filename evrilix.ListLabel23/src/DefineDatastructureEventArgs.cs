/*
 * Event data carrying the LlCore, the data provider and the design-mode flag given at
 * construction, all read-only afterwards; Handled is the one property a handler may set, and it
 * starts out false.
 */
using System;
using System.ComponentModel;
using evrilix.ListLabel23.DataProviders;

namespace evrilix.ListLabel23
{
    [EditorBrowsable(EditorBrowsableState.Never), Browsable(false)]
    public class DefineDatastructureEventArgs : EventArgs
    {
        public bool Handled { get; set; }

        public IDataProvider DataSource { get; private set; }

        public LlCore LlCore { get; private set; }
        
        public bool IsDesignMode { get; private set; }
        
        internal DefineDatastructureEventArgs(LlCore llCore, IDataProvider dataSource, bool isDesignMode)
        {
            LlCore = llCore;
            DataSource = dataSource;
            IsDesignMode = isDesignMode;
        }
    }
}
