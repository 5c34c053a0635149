namespace evrilix.cRM.COM
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// With no class interface generated, COM callers see only IDialogFormEvents.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    internal class DialogFormEvents : System.MarshalByRefObject, IDialogFormEvents
    {
        public delegate void ExecuteFctEventHandler(string name);

        public event ExecuteFctEventHandler ExecuteFctEvent;

        public delegate void TimerEventEventHandler(string name);

        public event TimerEventEventHandler TimerEventEvent;

        /// <summary>
        /// The form calls the sink back from the host's domain for as long as the dialog is open.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void ExecuteFct(string name)
        {
            // A call with no subscriber is ignored rather than throwing.
            if (ExecuteFctEvent != null)
                ExecuteFctEvent(name);
        }

        public void TimerEvent(string name)
        {
            if (TimerEventEvent != null)
                TimerEventEvent(name);
        }
    }
}
