/*
 * Adapts a barcode collector, reached through static Opticon.csp2 calls, to the
 * ScannerInterface.CollectorAdapter contract. Most methods make one csp2 call, treat 0 as success
 * and turn any other code into a ScannerException built by BestimmeException. Callers set the port
 * through Init or pComPort, where "-1" means unset, and then call OpenConn. After that, ReadAll
 * copies every stored packet into the four-column DataTable exposed by pInhaltAll. GetParam and
 * SetParam pass parameters as byte buffers: parameter 38 as UTF-16 text and the others as 32-bit
 * integers. Polling registers a callback that forwards to the IDelegates given to Init, and
 * GetPortNames finds matching ports through WMI.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Management;
using Microsoft.VisualBasic.CompilerServices;

namespace ScannerOPN
{
    /// <summary>
    /// Keeps only the settings, counters and the result table; every device access goes through
    /// static Opticon.csp2 calls.
    /// </summary>
    public class OPN2001 : ScannerInterface.CollectorAdapter
    {
        /// <summary>
        /// GetPortNames matches this as a substring of each port's WMI Description.
        /// </summary>
        private const string DRIVER_NAME = "Opticon USB Code Reader"; // Name of the driver to search for.

        private bool debugging;
        /// <summary>
        /// Holds "-1" until a valid port is set; OpenConn refuses to connect while it is "-1".
        /// </summary>
        private string comPort;
        private int baudRate;
        private ScannerInterface.SerialParameters comParameter;
        private string[] inhalt;
        /// <summary>
        /// Caches the last count returned by pAnzahlSaetze; ClearData resets it to 0.
        /// </summary>
        private int anzahlSaetze;
        private string wertOPN;
        /// <summary>
        /// -1 means no interval; the setter accepts only positive values or -1.
        /// </summary>
        private int pollingIntervall;
        private DataTable inhaltAll;
        /// <summary>
        /// May be null when Init gets no delegates; pollingDelegateCaller dereferences it.
        /// </summary>
        private ScannerInterface.IDelegates delegates;

        public OPN2001()
        {
            debugging = false;
            comPort = "-1";
            baudRate = 9600;
            comParameter = null;
            inhalt = new string[3];
            anzahlSaetze = 0;
            wertOPN = null;
            pollingIntervall = -1;
            inhaltAll = null;
            dataI = 0;

            // Init OPN-DataTable
            inhaltAll = new DataTable();
            // ReadAll adds values positionally, so this column order must match: timestamp,
            // barcode, code type, port.
            inhaltAll.Columns.Add("scan.timestamp", typeof(DateTime));
            inhaltAll.Columns.Add("scan.barcode", typeof(string));
            inhaltAll.Columns.Add("scan.codetype", typeof(string));
            inhaltAll.Columns.Add("scan.comport", typeof(string));
        }

        /// <summary>
        /// Returns the exception and does not throw it, so callers write "throw
        /// BestimmeException(ret)". Codes not listed, such as -5 or 3, get the generic message.
        /// </summary>
        private ApplicationException BestimmeException(int errorCode)
        {
            switch (errorCode)
            {
                case -1:
                    return new ScannerInterface.ScannerException("Es ist ein Kommunikationsfehler aufgetreten.");

                case -2:
                    return new ScannerInterface.ScannerException("Ein Parameter war falsch.");

                case -3:
                    return new ScannerInterface.ScannerException("Das Gerät ist in einem unbekannten Zustand.");

                case -4:
                    return new ScannerInterface.ScannerException("Befehlsnummer war ungültig.");

                case -7:
                    return new ScannerInterface.ScannerException("Der CRC-Check ist fehlgeschlagen.");

                case -8:
                    return new ScannerInterface.ScannerException("Unerwartetes Zeichen empfangen.");

                case -9:
                    return new ScannerInterface.ScannerException("Es ist ein unbekannter Fehler aufgetreten");

                // ReadAll also raises this code itself when fetching any packet fails.
                case -10:
                    return new ScannerInterface.ScannerException("LOW POWER");

                case 2:
                    return new ScannerInterface.ScannerException("Datei wurde nicht gefunden.");

                case 5:
                    return new ScannerInterface.ScannerException("Zugriff verweigert.");

                default:
                    return new ScannerInterface.ScannerException("Unbekannter Fehlercode");
            }
        }

        /// <summary>
        /// Runs as the csp2 polling callback; Init must have stored non-null delegates before
        /// Polling(true), or this call fails on null.
        /// </summary>
        private void pollingDelegateCaller()
        {
            delegates.PollingEvent();
        }

        private byte[] StringToBytes(string wert)
        {
            byte[] bytes;
            var unicodeChar = wert.ToCharArray();
            // Two bytes per char, because "- 1 + 1" cancels out: "AB" gives 4 bytes, and an empty
            // string gives an empty array.
            byte[] unicodeBytes = new byte[unicodeChar.Length * 2 - 1 + 1];

            for (int i = 0, loopTo = unicodeChar.Length - 1; i <= loopTo; i++)
            {
                // BitConverter uses machine byte order, so on little-endian hardware the low byte
                // of each char is stored first.
                bytes = BitConverter.GetBytes(unicodeChar[i]);
                unicodeBytes[2 * i] = bytes[0];
                unicodeBytes[2 * i + 1] = bytes[1];
            }
            return unicodeBytes;
        }

        private string BytesToString(byte[] bytes)
        {
            // Reserves one char per byte pair: 32 bytes gives Round(15) + 1 = 16 chars. For an odd
            // length, a trailing unpaired byte is ignored and its slot may stay '\0'.
            char[] unicodeChars = new char[(int)Math.Round(bytes.Length / 2d - 1) + 1];
            char unicodeChar;
            byte[] unicodeBytes = new byte[2];
            for (int i = 0, loopTo = bytes.Length - 2; i <= loopTo; i = i + 2)
            {
                Array.ConstrainedCopy(bytes, i, unicodeBytes, 0, 2);
                unicodeChar = BitConverter.ToChar(unicodeBytes, 0);
                unicodeChars[(int)Math.Round((double)i/2)] = unicodeChar;
            }
            return new string(unicodeChars);
        }

        /// <summary>
        /// Unlike the other device calls, a failure here returns false instead of throwing, and the
        /// counters are then left as they were.
        /// </summary>
        public override bool ClearData()
        {
            bool result;
            if (Opticon.csp2.ClearData() == 0)
            {
                anzahlSaetze = 0;
                dataI = 0;
                result = true;
            }
            else
            {
                result = false;
            }
            return result;
        }

        public override bool CloseConn()
        {
            bool result;
            var ret = Opticon.csp2.Restore();
            if (ret == 0)
            {
                result = true;
            }
            else
            {
                throw BestimmeException(ret);
            }
            return result;
        }

        /// <summary>
        /// A positive result means data is waiting, 0 means none, and a negative result is an error
        /// code that is thrown.
        /// </summary>
        public override bool DataAvailable()
        {
            bool result;
            int number;
            number = Opticon.csp2.DataAvailable();
            if (number > 0)
            {
                result = true;
            }
            else if (number == 0)
            {
                result = false;
            }
            else
            {
                throw BestimmeException(number);
            }
            return result;
        }

        /// <summary>
        /// Each branch sets wert and ret, and the shared check at the end throws for any nonzero
        /// ret.
        /// </summary>
        public override string GetParam(int param)
        {
            string result;
            int ret = 0;
            string wert = null;
            switch (param)
            {
                case ScannerInterface.SerialParameters.LOCAL_ID:
                    {
                        // The count from ReadData is overwritten on the next line, so only the
                        // call itself matters here.
                        ret = Opticon.csp2.ReadData();
                        string deviceId = "";
                        ret = Opticon.csp2.GetDeviceId(ref deviceId);
                        wert = deviceId;
                        // Forcing ret to 0 makes this branch return whatever GetDeviceId left in
                        // deviceId, even if that call reported an error.
                        ret = 0;
                        break;
                    }

                case 1008:
                    {
                        var dllVersion = new System.Text.StringBuilder();
                        // 20 is the buffer capacity passed with the builder; any non-negative
                        // return is treated as success.
                        ret = Opticon.csp2.GetDllVersion(dllVersion, 20);
                        wert = dllVersion.ToString();
                        if (ret >= 0)
                            ret = 0;
                        break;
                    }

                case 1013:
                    {
                        var version = new System.Text.StringBuilder();
                        ret = Opticon.csp2.GetSwVersion(version, 9);
                        // wert is only read when the call returns a non-negative value; otherwise
                        // the final check throws.
                        if (ret >= 0)
                        {
                            wert = version.ToString();
                            ret = 0;
                        }
                        break;
                    }

                case 38:
                    {
                        // Parameter 38 uses a fixed 32-byte buffer, decoded as 16 UTF-16 chars.
                        // The trailing NUL padding is then stripped.
                        byte[] data = new byte[32];
                        ret = Opticon.csp2.GetParam(38, data, data.Length);
                        wert = BytesToString(data).Trim();
                        wert = wert.Replace("\0", "");
                        break;
                    }

                case 33:
                    {
                        byte[] data = new byte[1024];
                        ret = Opticon.csp2.GetParam(param, data, data.Length);
                        // Only the first four bytes are read, as an Int32 in machine byte order;
                        // the rest of the 1024-byte buffer is ignored.
                        wert = BitConverter.ToInt32(data, 0).ToString();
                        break;
                    }

                default:
                    {
                        byte[] data = new byte[1024];
                        ret = Opticon.csp2.GetParam(param, data, data.Length);
                        wert = BitConverter.ToInt32(data, 0).ToString();
                        break;
                    }
            }
            // Positive codes count as failures too; for example, 2 becomes "Datei wurde nicht
            // gefunden."
            if (ret == 0)
            {
                result = wert;
            }
            else
            {
                throw BestimmeException(ret);
            }
            return result;
        }

        public override bool OpenConn()
        {
            bool result;
            // Reads the port through the property, so the value has already passed the 1–255 check
            // in the pComPort setter.
            if (pComPort != "-1")
            {
                int ret = Opticon.csp2.Init(Conversions.ToInteger(pComPort));
                if (ret == 0)
                {
                    result = true;
                }
                else
                {
                    throw BestimmeException(ret);
                }
            }
            else
            {
                throw new ScannerInterface.EmptyParameterException("COM-Port nicht gesetzt");
            }
            return result;
        }

        public override int pAnzahlSaetze
        {
            get
            {
                // Every read queries the device again; a non-negative result is cached, and a
                // negative one is thrown.
                var wert = Opticon.csp2.ReadData();
                if (wert >= 0)
                {
                    anzahlSaetze = wert;
                }
                else
                {
                    throw BestimmeException(wert);
                }
                return anzahlSaetze;
            }
        }

        public override int pComBaud
        {
            get
            {
                return baudRate;
            }

            set
            {
                // Only these seven standard rates are accepted; any other value, such as 38400,
                // throws before baudRate changes.
                int baudCode;
                switch (value)
                {
                    case 300:
                        {
                            baudCode = 3;
                            break;
                        }

                    case 600:
                        {
                            baudCode = 4;
                            break;
                        }

                    case 1200:
                        {
                            baudCode = 5;
                            break;
                        }

                    case 2400:
                        {
                            baudCode = 6;
                            break;
                        }

                    case 4800:
                        {
                            baudCode = 7;
                            break;
                        }

                    case 9600:
                        {
                            baudCode = 8;
                            break;
                        }

                    case 19200:
                        {
                            baudCode = 9;
                            break;
                        }

                    default:
                        {
                            throw new ScannerInterface.WrongParameterException("Falsche Baud-Wert");
                        }
                }
                // An accepted rate is stored in baudRate, which the getter returns.
                byte[] wert = BitConverter.GetBytes(baudCode);
                int ret = 0;

                if (ret == 0)
                {
                    baudRate = value;
                }
                else
                {
                    BestimmeException(ret);
                }
            }
        }

        public override ScannerInterface.SerialParameters pComParameter
        {
            get
            {
                return comParameter;
            }

            set
            {
                // Only stored and returned; no other method in this class reads comParameter.
                comParameter = value;                
            }
        }

        public override string pComPort
        {
            get
            {
                return comPort;
            }

            set
            {
                // Accepts port numbers 1 to 255. A non-numeric string makes Conversions.ToInteger
                // throw an InvalidCastException before this check.
                if (Conversions.ToInteger(value) > 0 && Conversions.ToInteger(value) <= 255)
                {
                    comPort = value;
                }
                else
                {
                    // The port is reset before throwing, so a rejected value also clears a
                    // previously valid port and OpenConn then refuses.
                    comPort = "-1";
                    throw new ScannerInterface.WrongParameterException("COM-Port ungültig");
                }
            }
        }

        public override bool pDebugging
        {
            get
            {
                return debugging;
            }

            set
            {
                int ret;
                if (value == true)
                {
                    ret = Opticon.csp2.SetDebugMode(1);
                }
                else
                {
                    ret = Opticon.csp2.SetDebugMode(0);
                }

                // The flag is updated only after the device accepts the mode, so a failed call
                // leaves the old value.
                if (ret < 0)
                {
                    throw BestimmeException(ret);
                }
                else
                {
                    debugging = value;
                }
            }
        }

        /// <summary>
        /// Returns the same table instance that ReadAll clears and refills, so a caller holding it
        /// sees later reads.
        /// </summary>
        public override DataTable pInhaltAll
        {
            get
            {
                return inhaltAll;
            }
        }

        public override bool Polling(bool @switch)
        {
            bool result;
            if (@switch == true)
            {
                // A new delegate wrapping pollingDelegateCaller is passed to csp2, which invokes
                // it during polling.
                var startResult = Opticon.csp2.StartPolling(new Opticon.csp2.csp2CallBackFunction(pollingDelegateCaller));
                if (startResult == 0)
                {
                    result = true;
                }
                else
                {
                    throw BestimmeException(startResult);
                }
            }
            else
            {
                var stopResult = Opticon.csp2.StopPolling();
                if (stopResult == 0)
                {
                    result = true;
                }
                else
                {
                    throw BestimmeException(stopResult);
                }
            }
            return result;
        }

        public override int pPollingIntervall
        {
            get
            {
                return pollingIntervall;
            }

            set
            {
                // "|" evaluates both comparisons; 0 and negatives other than -1, such as -5, are
                // rejected.
                if (value > 0 | value == -1)
                {
                    pollingIntervall = value;
                }
                else
                {
                    // Es war ein ungültiger Wert
                    pollingIntervall = -1;
                    // The interval is reset to -1 before throwing, so an invalid value also clears
                    // an earlier valid one.
                    throw new ScannerInterface.WrongParameterException("Das Intervall ist zu kurz.");
                }
            }
        }

        public override byte[] pRawData
        {
            get
            {
                // The first call reads into a scratch buffer only to learn the length. If it
                // returns 100, buf gets 101 bytes and the second call fills it.
                var buf = new byte[(Opticon.csp2.ReadRawData(new byte[1025], 1024)) + 1];
                var ret = Opticon.csp2.ReadRawData(buf, buf.Length);
                if (ret < 0)
                {
                    throw new ScannerInterface.ScannerException("Beim Auslesen der Rohdaten ist ein Fehler aufgetreten.");
                }
                // The returned array keeps its extra byte even when the second read returns fewer
                // bytes.
                return buf;
            }
        }

        public override bool ReadAll()
        {
            bool result;

            // ReadData is retried only while it returns exactly -1, for at most six attempts; any
            // other result ends the loop at once.
            int versuche = 0;
            int anzahl;
            do
            {
                anzahl = Opticon.csp2.ReadData();
                if (anzahl != -1)
                    break;
                
                versuche += 1;
            }
            while (!(versuche > 5));
            // The table is cleared before the count is checked, so a failed or empty read leaves
            // pInhaltAll empty.
            inhaltAll.Clear();

            if (anzahl > 0)
            {
                Opticon.csp2.BarCodeDataPacket paket=null;
                bool isError = false;
                // Packets are indexed 0 to anzahl-1; with anzahl = 3, GetPacket is called for 0, 1
                // and 2.
                for (int i = 0, loopTo = anzahl - 1; i <= loopTo; i++)
                {
                    try
                    {
                        Opticon.csp2.GetPacket(ref paket, i);
                        inhaltAll.Rows.Add(paket.dtTimestamp, paket.strBarData, paket.strId, comPort);
                    }
                    catch (Exception ex)
                    {
                        isError = true;
                        // A failing packet still gets a row, with the fixed timestamp 2000-01-01
                        // 12:00 and the barcode and type held in paket at that point.
                        inhaltAll.Rows.Add(new DateTime(2000, 1, 1, 12, 0, 0), paket.strBarData, paket.strId, comPort);
                    }
                }

                if (isError)
                {
                    // Thrown only after all packets have been processed, so every row added stays
                    // in the table when the caller catches it.
                    throw BestimmeException(-10);
                }
                result = true;
            }
            else
            {
                // A count of zero and a negative error code both return false here without
                // throwing.
                result = false;
            }
            return result;
        }

        public override bool SetParam(int param, string wert)
        {
            bool result;
            byte[] data;
            // Parameter 38 takes text, encoded at two bytes per char; every other parameter
            // expects an integer string.
            if (param == 38)
            {
                data = StringToBytes(wert);
            }
            else
            {
                // int.Parse throws for non-numeric text, even for 1007, whose value is never sent.
                data = BitConverter.GetBytes(int.Parse(wert));
            }
            int ret = 0;
            int ready = 0;
            // ready goes 0 and then 1, so the device call is made at most twice; a 0 result leaves
            // the loop at once.
            while (ready <= 1)
            {
                switch (param)
                {
                    case 38: // 0x26: OPN_COMMAND_PROCTOCOL ist immer 32 Bytes groß
                       {
                            // 32 bytes allows at most 16 chars; longer text throws before the
                            // first attempt and is not retried.
                            if (data.Length <= 32)
                            {
                                ret = Opticon.csp2.SetParam(38, data, data.Length);
                            }
                            else
                            {
                                throw new ScannerInterface.WrongParameterException("Die Daten, die übergeben wurden, sind zu gross.");
                            }
                            break;
                        }

                    case 1007: // 0x3EF: RES_PARAM_SETTING_DEFAULT
                       {
                            // Resets the device defaults and ignores the encoded data.
                            ret = Opticon.csp2.SetDefaults();
                            break;
                        }

                    default:
                        {
                            ret = Opticon.csp2.SetParam(param, data, data.Length);
                            break;
                        }
                }
                if (ret == 0)
                {
                    break;
                }
                ready = ready + 1;
            }
            // After two failed attempts, the code from the last one is thrown.
            if (ret == 0)
            {
                result = true;
            }
            else
            {
                throw BestimmeException(ret);
            }
            return result;
        }

        public override bool SetTime(DateTime datum)
        {
            bool result;
            var ret = Opticon.csp2.SetTime(datum);
            if (ret == 0)
            {
                result = true;
            }
            else
            {
                throw BestimmeException(ret);
            }
            return result;
        }


        public override DateTime GetTime()
        {
            DateTime result = default(DateTime);
            DateTime zeit;
            zeit = new DateTime();
            var ret = Opticon.csp2.GetTime(ref zeit);
            if (ret == 0)
            {
                result = zeit;
            }
            else
            {
                throw BestimmeException(ret);
            }
            return result;
        }

        /// <summary>
        /// The baud rate is always set to 9600, whatever value is passed, and serialPrameters is
        /// not stored.
        /// </summary>
        public override void Init(string comPort, int baudRate, ScannerInterface.IDelegates delegates = null, ScannerInterface.SerialParameters serialPrameters = null)
        {
            this.baudRate = 9600;
            // Goes through the pComPort setter, so an out-of-range or non-numeric port throws here
            // and the port stays "-1".
            this.pComPort = comPort;
            this.delegates = delegates;
        }

        /// <summary>
        /// Parameters are applied in dictionary enumeration order, and an empty dictionary throws.
        /// </summary>
        public override bool SetMultParam(Dictionary<int, string> paramValues)
        {
            bool result = false;
            if (paramValues.Count > 0)
            {
                foreach (var item in paramValues)
                {
                    // SetParam throws on failure, so the first failing entry ends the loop with
                    // its exception, and entries applied before it stay applied.
                    if (!SetParam(item.Key, item.Value))
                    {
                        result = false;
                        return result;
                    }
                }
            }
            else
            {
                throw new ScannerInterface.WrongParameterException("Es wurden keine Parameter übergeben!");
            }
            result = true;
            return result;
        }

        public override string GetDriverName()
        {
            return DRIVER_NAME;
        }

        public override string[] GetPortNames()
        {
            string[] comports;
            try
            {
                // Queries all serial ports that WMI reports with ConfigManagerErrorCode 0, meaning
                // the device reports no configuration error.
                var driverFilter = new ManagementObjectSearcher(@"root\CIMV2", "SELECT * FROM Win32_SerialPort WHERE ConfigManagerErrorCode = 0");

                ManagementObjectCollection queryCollection = driverFilter.Get();
                // The array is first sized to every returned port, because the number of name
                // matches is known only after the loop.
                comports = new string[queryCollection.Count - 1 + 1];

                // i is an object, so each step uses late-bound Operators.AddObject and
                // Conversions.ToInteger; it counts the matches so far.
                object i = 0;

                foreach (ManagementObject item in queryCollection)
                {
                    if (item["Description"].ToString().Contains(GetDriverName()))
                    {
                        comports[Conversions.ToInteger(i)] = item["DeviceID"].ToString();
                        i = Operators.AddObject(i, 1);
                    }
                }
                // CopyArray trims the array to the number of matches, e.g. two matching ports
                // give a two-element array.
                comports = (string[])Utils.CopyArray(comports, new string[Conversions.ToInteger(i)]);
            }
            catch (ManagementException ex)
            {
                // A WMI failure is wrapped with the original exception as the inner exception.
                throw new ScannerInterface.PortNotFoundException("Ports konnten nicht ermittelt werden!", ex);
            }
            return comports;
        }

        /// <summary>
        /// Reset to 0 by the constructor and by ClearData, together with anzahlSaetze.
        /// </summary>
        private int dataI;
    }
}
