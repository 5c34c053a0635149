using System;
using System.Data;
using System.IO;
using System.Reflection;
using ScannerInterface;

namespace ScannerHost
{
    /// <summary>
    /// The host's part for any scanner driver: picks the driver class by name, Init, OpenConn;
    /// Read runs ReadAll and returns pInhaltAll (with the scans a cable device pushed meanwhile);
    /// Close runs ClearData (where the driver offers it) and CloseConn.
    /// </summary>
    public class ScannerHost : IDelegates
    {
        public readonly CollectorAdapter Driver;
        private DataTable pushed;

        /// <param name="driverClass">assembly-qualified class name, e.g. "ScannerClab.CIPHERLAB, ScannerClab"</param>
        public ScannerHost(string driverClass, string port, int baud)
        {
            Driver = (CollectorAdapter)Activator.CreateInstance(Type.GetType(driverClass, true));
            Driver.Init(port, baud, this);
            Driver.OpenConn();
        }

        public DataTable Read()
        {
            Driver.ReadAll();
            var table = Driver.pInhaltAll.Copy();
            if (pushed != null) table.Merge(pushed);
            pushed = null;
            return table;
        }

        public void Close()
        {
            try { Driver.ClearData(); }
            catch (NotImplementedException) { } // the driver offers no clear (027)
            Driver.CloseConn();
        }

        public void PollingEvent() { Console.WriteLine("polling: " + Driver.pAnzahlSaetze + " scans waiting"); }

        public void DataReceived()
        {
            if (pushed == null) pushed = Driver.pInhaltAll.Clone();
            pushed.Merge(Driver.pInhaltAll);
        }

        /// <summary>ScannerHost.exe driver-folder "Namespace.Class, Assembly" port baud</summary>
        public static void Main(string[] args)
        {
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) => Assembly.LoadFrom(Path.Combine(args[0], new AssemblyName(e.Name).Name + ".dll"));
            var host = new ScannerHost(args[1], args[2], int.Parse(args[3]));
            foreach (DataRow row in host.Read().Rows)
                Console.WriteLine(string.Join(";", row.ItemArray));
            host.Close();
        }
    }
}
