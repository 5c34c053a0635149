using System;
using System.Windows.Forms;

namespace evrilix.cRM.COM
{
    /// <summary>
    /// Unlike Project, a null object is accepted here; IsNull reports that case and every other
    /// member then throws.
    /// </summary>
    public class ListViews : IDisposable
    {
        // Class Globals...
        private object listViews;
        private Finalizer finalizer;


         #region Constructors and Destructors

        public ListViews(object listViews)
        {
            // Stored without a null check; Finalizer receives null in that case.
            this.listViews = listViews;

            this.finalizer = new Finalizer(this.listViews);

            // Registierung des Objektes um am Ende alle ListView objecte automatisch freigeben zu koennen.
            ObjectRefList.Instance.Add(this);
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Creating ListViews!");
        }

        ~ListViews()
        {
            Dispose();
        }

        public void Dispose()
        {
            System.Diagnostics.Trace.WriteLine(">>>>>>>>>>> Disposing (by Dispose) ListViews!");
            if (this.finalizer != null)
            {
                this.finalizer.Dispose();
            }
        }

        #endregion

  
        #region Public Members

        public bool IsNull()
        {
            if (this.listViews == null)
                return true;
            return false;
        }

        /// <summary>
        /// Returns the currently active view.
        ///</summary>
        public View ActiveView
        {
            get
            {
                // Invoked as a method, not read as a property; a null result means there is no
                // active view.
                object retObj =
                       listViews.GetType().InvokeMember("ActiveView",
                           System.Reflection.BindingFlags.InvokeMethod,
                              null, listViews, null);
                if (retObj != null)
                    return new View(retObj);
                return null;

            }
        }

        /// <summary>
        /// Returns the number of open views.
        ///</summary>
        public Int32 Count
        {
            get
            {
                object retObj =
                       listViews.GetType().InvokeMember("Count",
                           System.Reflection.BindingFlags.GetProperty,
                              null, listViews, null);
                // Int32.Parse on the string form; for example "3" becomes 3.
                return Int32.Parse(retObj.ToString());

            }
        }

        /// <summary>
        /// Closes the current view.
        ///</summary>
        public bool CloseActiveView()
        {
            object retObj =
                      listViews.GetType().InvokeMember("CloseActiveView",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, listViews, null);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// Closes the specified view.
        ///</summary>
        /// <param name="index">index</param>
        public bool CloseView(Int64 index)
        {
            object[] par = { index };

            object retObj =
                      listViews.GetType().InvokeMember("CloseView",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, listViews, par);
            return bool.Parse(retObj.ToString());
        }

        /// <summary>
        /// Reference to a ListView object. Allows for index based access of the open instances.
        ///</summary>
        /// <param name="index">index</param>
        public View Item(Int64 index)
        {
            // The index is marshalled as a 64-bit variant; whether it starts at 0 or 1 depends on
            // the automation collection.
            object[] par = { index  };

            object retObj =
                      listViews.GetType().InvokeMember("Item",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, listViews, par);
            if (retObj != null)
                return new View(retObj);
            return null;
        }

        /// <summary>
        /// A reference to a ListView object. Allows for name based access of the open instances.
        ///</summary>
        /// <param name="viewName">viewName</param>
        public View ItemByName(string viewName)
        {
            object[] par = { viewName  };

            object retObj =
                      listViews.GetType().InvokeMember("ItemByName",
                          System.Reflection.BindingFlags.InvokeMethod,
                             null, listViews, par);
            if (retObj != null)
                return new View(retObj);
            return null;
        }

        /// <summary>
        /// A reference to a ListView object. Allows for index based access of the open instances. Opens a view for specific Tag ID (Concerns the browser).
        ///</summary>
        public View ItemByTagID(string tagID)
        {
            object[] par = { tagID };

            // Bound with SetProperty: the automation side makes the view with this tag the active
            // one and returns nothing, so the active view is read back and returned when its tag
            // matches.
            listViews.GetType().InvokeMember("ItemByTagID",
                System.Reflection.BindingFlags.SetProperty,
                   null, listViews, par);
            View view = ActiveView;
            if (view != null && view.TagID == tagID)
                return view;
            return null;
        }
 
        #endregion
    }
}
