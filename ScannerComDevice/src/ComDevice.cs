/*
 * Wraps a serial port as a scanner adapter that reads newline-terminated barcodes into a
 * two-column table and notifies a callback after each one. Settings are stored first through Init
 * or the p-properties; OpenConn then builds and opens the port from them, and the serial property
 * setter hooks dataReceiver onto its DataReceived event. Each received line is added as a row, the
 * callback runs, and the table is emptied again, all under a lock on this instance. GetPortNames
 * lists serial ports via WMI, filtered by the driver name.
 */
using System;
using System.Data;
using System.IO.Ports;
using ScannerInterface;
using Logging;
using System.Threading;
using System.Reflection;
using System.Management;
using System.Runtime.CompilerServices;

namespace ScannerComDevice
{
    public class ComDevice : CableAdapter
    {
        #region declarations

        private const string DRIVER_NAME = "xxx";
        private SerialPort _serial;
        /// <summary>
        /// The setter detaches the handler from the old port before attaching it to the new one, so
        /// a port that is replaced stops feeding dataReceiver. A freshly created delegate still
        /// removes the earlier one because delegates with the same target and method compare equal.
        /// </summary>
        private SerialPort serial
        {
            get { return _serial; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set
            {
                SerialDataReceivedEventHandler receiver = new SerialDataReceivedEventHandler(dataReceiver);

                if (_serial != null)
                    _serial.DataReceived -= receiver;

                _serial = value;

                if (_serial != null)
                    _serial.DataReceived += receiver;
            }
        }
        private int baud;
        private SerialParameters comParameter;
        private int comPort;
        private DataTable inhaltAll;
        private string suffix;
        private IDelegates delegates;

        private static IWRLogManager logmanager = IWRLogManager.getInstance();
        private static ILogAbstract logger = logmanager.getLogger(typeof(ComDevice));
        private static ILogAbstract errorLogger = logmanager.getErrorLogger(typeof(ComDevice));

        #endregion

        #region EventHandling

        public override bool CloseConn()
        {
            try
            {
                if (serial != null)
                    serial.Close();
                return true;
            }
            catch (Exception ex)
            {
                errorLogger.Error("CloseCon", ex);
                throw new ScannerInterface.ScannerException("Beim Schliessen der Verbindung ist ein Fehler aufgetreten", ex);
            }
        }

        public override bool OpenConn()
        {
            // The constructor sets baud to 9600 but comPort to 0, so the port must be set through
            // Init or pComPort before this call, or it throws.
            if (baud > 0 && comPort > 0)
            {
                logger.DebugFormat("{0}:{1}: {2}", this.GetType(), MethodInfo.GetCurrentMethod(), "OpenConn:" + comPort.ToString() + "/" + baud.ToString());
                serial = new SerialPort("COM" + comPort, baud);
                // This 1000 ms read timeout stays in effect unless comParameter supplies a
                // different one.
                serial.ReadTimeout = 1000;

                if (comParameter != null)
                {
                    try
                    {
                        // A value of -1 in the numeric SerialParameters fields means the
                        // SerialPort default, or the timeout above, is kept.
                        if (comParameter.spDataBits != -1)
                            serial.DataBits = comParameter.spDataBits;

                        if (comParameter.spReadBufferSize != -1)
                            serial.ReadBufferSize = comParameter.spReadBufferSize;

                        if (comParameter.spReadTimeout != -1)
                            serial.ReadTimeout = comParameter.spReadTimeout;

                        serial.DiscardNull = comParameter.spDiscardNull;
                        serial.DtrEnable = comParameter.spDTREnable;
                        serial.Handshake = comParameter.spHandshakeProtocol;
                        serial.Parity = comParameter.spParityBit;
                        serial.RtsEnable = comParameter.spRTSEnable;
                        serial.StopBits = comParameter.spStopBitsKind;
                    }
                    catch (Exception ex)
                    {
                        errorLogger.Error("OpenConn", ex);
                        // Any invalid value rejected by a SerialPort setter is reported as a
                        // parameter error, and the port is never opened.
                        throw new EmptyParameterException("Ein oder mehrere SerialParameter war falsch", ex);
                    }
                }

                try
                {
                    serial.Open();
                    logger.DebugFormat("{0}:{1}: {2}", this.GetType(), MethodInfo.GetCurrentMethod(), "OpenConn: OK");
                    return true;
                }
                catch (Exception ex)
                {
                    errorLogger.Error("OpenConn", ex);
                    throw new ScannerInterface.ScannerException("Beim Herstellen der Verbindung ist ein Fehler aufgetreten", ex);
                }
            }
            else
            {
                throw new EmptyParameterException("Wichtige Parameter wurden nicht gesetzt.");
            }
        }

        public override int pComBaud
        {
            get { return baud; }
            set { baud = value; }
        }

        public override SerialParameters pComParameter
        {
            get { return comParameter; }
            set { comParameter = value; }
        }

        public override string pComPort
        {
            get { return comPort.ToString(); }
            set
            {
                // Accepts 1 to 255: "3" gives COM3 when opened, while "0" or "256" throws.
                // Convert.ToInt32 turns a null string into 0, which is rejected the same way.
                // Non-numeric text fails inside Convert.ToInt32 before this check.
                if (Convert.ToInt32(value) > 0 & Convert.ToInt32(value) <= 255)
                    comPort = Convert.ToInt32(value);
                else
                    throw new WrongParameterException("Der COM-Port ist ungültig.");
            }
        }

        public override DataTable pInhaltAll
        {
            get { return inhaltAll; }
        }

        public override string pSuffix
        {
            // Maps the stored control characters back to the names the setter accepts. For example
            // "CRLF" is stored as "\r\n" and read back as "CRLF", and any other text is returned
            // unchanged.
            get
            {
                string wert = "";

                switch (suffix)
                {
                    case "\n":
                        wert = "LF";
                        break;

                    case "\r":
                        wert = "CR";
                        break;

                    case "\x02":
                        wert = "STX";
                        break;

                    case "\x03":
                        wert = "ETX";
                        break;

                    case "\r\n":
                        wert = "CRLF";
                        break;

                    default:
                        wert = suffix;
                        break;
                }

                if (suffix == "\n")
                    wert = "LF";

                return wert;
            }
            set
            {
                switch (value)
                {
                    case "LF":
                        suffix = "\n";
                        break;

                    case "CR":
                        suffix = "\r";
                        break;

                    case "STX":
                        suffix = "\x02";
                        break;

                    case "ETX":
                        suffix = "\x03";
                        break;

                    case "CRLF":
                        suffix = "\r\n";
                        break;

                    // "None" is stored as an empty string, so the getter returns "" rather than
                    // "None" and dataReceiver keeps the port's default NewLine.
                    case "None":
                        suffix = String.Empty;
                        break;

                    default:
                        suffix = value;
                        break;
                }
            }
        }

        private void dataReceiver(object sender, SerialDataReceivedEventArgs e)
        {
            logger.DebugFormat("{0}:{1}: {2}", this.GetType(), MethodInfo.GetCurrentMethod(), "Received=" + e.ToString() + " (COM:" + comPort.ToString() + ", Suffix:[" + suffix + "])");

            // Only character events are processed; an end-of-file event from the port is logged
            // and ignored.
            if (e.EventType != SerialData.Chars)
                return;

            // With a null or empty suffix the port's NewLine stays at its default "\n", and
            // ReadLine waits for that instead.
            if (suffix != null & String.Compare(suffix, String.Empty) != 0 & String.Compare(suffix, "None") != 0)
                serial.NewLine = suffix;

            // The lock is shared with ClearData, so clearing and reading cannot interleave with
            // adding a row.
            Monitor.Enter(this);
            try
            {
                // ReadLine blocks until the NewLine arrives or ReadTimeout expires. A timeout is
                // caught below and logged, so no row is added.
                inhaltAll.Rows.Add(new object[]
                {
                    comPort,
                    serial.ReadLine()
                });
            }
            catch (Exception ex)
            {
                errorLogger.Error("dataReceiver", ex);
            }
            try
            {
                // The callback is invoked even when the read failed. It must read pInhaltAll
                // during the call, because the table is cleared right after it returns.
                if (delegates != null)
                    delegates.DataReceived();

                inhaltAll.Clear();
            }
            finally
            {
                Monitor.Exit(this);
            }
        }

        /// <summary>
        /// pComPort is set first, so an invalid port throws before baud rate, parameters or
        /// callback are changed.
        /// </summary>
        public override void Init(string comPort, int baudRate, IDelegates delegates = null, SerialParameters serialPrameters = null)
        {
            this.pComPort = comPort;
            this.pComBaud = baudRate;
            this.comParameter = serialPrameters;
            this.delegates = delegates;
        }

        public override bool ClearData()
        {
            Monitor.Enter(this);
            inhaltAll.Rows.Clear();
            Monitor.Exit(this);

            // Always returns false, the default for bool, even though the rows were cleared.
            return default(bool);
        }
        #endregion

        public ComDevice()
        {
            this.serial = null;
            this.baud = 9600;
            this.comParameter = null;
            this.comPort = 0;
            this.suffix = null;
            // Rows hold the port number and the barcode text, in the order dataReceiver adds them.
            this.inhaltAll = new DataTable();
            this.inhaltAll.Columns.Add("scan.comport", typeof(String));
            this.inhaltAll.Columns.Add("scan.barcode", typeof(String));
        }

        public override string GetDriverName()
        {
            return DRIVER_NAME;
        }

        public override string[] GetPortNames()
        {
            try
            {
                var usbSearcher = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_SerialPort WHERE ConfigManagerErrorCode = 0");

                var usbDevices = usbSearcher.Get();
                // The array is sized for every matching port, for example 4 entries for 4 ports
                // found. It is then truncated to the number that matched the driver name, so with
                // 2 matches only indexes 0 and 1 are kept.
                var usbPortNames = new string[usbDevices.Count - 1 + 1];

                int usbIndex = 0;
                foreach (ManagementObject device in usbDevices)
                {
                    // Description and DeviceID are read as WMI properties of Win32_SerialPort.
                    // Only ports whose description contains DRIVER_NAME are kept.
                    if (device["Description"].ToString().Contains(GetDriverName()))
                    {
                        usbPortNames[usbIndex] = device["DeviceID"].ToString();
                        usbIndex = usbIndex + 1;
                    }
                }
                usbPortNames = (string[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(usbPortNames, new string[usbIndex]);
                return usbPortNames;
            }
            catch (ManagementException ex)
            {
                errorLogger.Error("GetPortNames", ex);
                // Only WMI query failures are converted to PortNotFoundException; other exceptions
                // propagate unchanged.
                throw new PortNotFoundException("Ports konnten nicht ermittelt werden!", ex);
            }
        }
    }
}
