/*
 * Adapts a serial barcode collector driven through the csp2 library to the CollectorAdapter
 * interface. Most operations forward to a csp2 call and turn its integer status into true, false
 * or a ScannerException with a German message. Init stores the port, which pComPort checks to be 1
 * to 16, and OpenConn then opens the connection. pAnzahlSaetze and ReadAll pull the buffered
 * barcodes into a four-column DataTable exposed by pInhaltAll. A wait flag and a one-shot
 * one-second timer space out calls: after ReadData or ClearData, the next call that starts with
 * TimerWait blocks until the timer clears the flag. Parameter values travel as strings, packed as
 * UTF-16 for the scanner name (parameter 38) and as a 32-bit integer otherwise, and GetPortNames
 * uses WMI to find serial ports whose description contains the driver name.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO.Ports;
using System.Management;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using ScannerInterface;
using Opticon;

namespace CS1504NET
{
    public class CS1504 : CollectorAdapter
    {

        /// <summary>
        /// GetPortNames keeps only ports whose WMI Description contains this text, so a port with a
        /// different description is never returned.
        /// </summary>
        private const string DRIVER_NAME = "Prolific";				//defines the driver name of the ports the scanner is searched on

        /// <summary>
        /// Status codes returned by csp2 calls and matched in the switch statements below. Zero is
        /// success and negative values are errors. The positive FILE_NOT_FOUND and ACCESS_DENIED
        /// are recognised only where a switch lists them; elsewhere they fall to that switch's
        /// default.
        /// </summary>
        private const int STATUS_OK = 0;						//value set when the status is OK
        private const int COMMUNICATIONS_ERROR = -1;			//value set when a Communications error was encountered
        private const int BAD_PARAM = -2;						//value set when the function was unsuccessful because it was passed a bad parameter
        private const int SETUP_ERROR = -3;					//value set when there was an Installation error
        private const int INVALID_COMMAND_NUMBER = -4;		//value set when the command number is invalid
        private const int COMMAND_LRC_ERROR = -7;				//value set when the command function returns -7 when the received packet was corrupted
        private const int RECEIVED_CHARACTER_ERROR = -8;		//value set when the command function returns -8 when a received character was corrupted.
        private const int GENERAL_ERROR = -9;					//value set when a General error was encountered
        private const int FILE_NOT_FOUND = 2;					//value set when the driver file not found
        private const int ACCESS_DENIED = 5;					//value returned when the device cannot be accessed


        //works for setting and reading the parameters of the csp scanner  

        //Constants defined by the opticon campus scanner protocul

        // Parameter ausschalten
        private const int PARAM_OFF = 0;       // [x]  defines the OFF parameter

        // Parameter anschalten
        private const int PARAM_ON = 1;       // [x]  defines the ON parameter


        // Wert bei verfügbaren Daten
        private const int DATA_AVAILABLE = 1;      // [x]  indicates data is available


        // Wert bei nicht verfügbaren Daten
        private const int NO_DATA_AVAILABLE = 0;      // [x]  indicates that no data is available


        // Keine Befehlsnummer
        private const int DETERMINE_SIZE = 0;

        //All the data is saved in a datatable structure 
        private int comPort;
        /// <summary>
        /// Holds the rows read by ReadAll, one per barcode. The column layout is fixed in the
        /// constructor, and pInhaltAll returns this same instance, so callers holding it see later
        /// refreshes.
        /// </summary>
        private DataTable inhaltAll;
        /// <summary>
        /// Returned by pComBaud. Init sets it to 9600, and the pComBaud setter ignores assignments.
        /// </summary>
        private int baudRate;
        /// <summary>
        /// Mirrors the last debug mode the library accepted; pDebugging updates it only after
        /// SetDebugMode returns STATUS_OK.
        /// </summary>
        private bool debugging;
        private IDelegates delegates;
        //Timer which disables serial polling before checking if data is available
        private bool wait;
        /// <summary>
        /// TimerCall clears the wait flag on a thread-pool thread while TimerWait polls it on the
        /// calling thread. Keeping the timer in this field holds a reference to it until the next
        /// TimerStart replaces it.
        /// </summary>
        private System.Threading.Timer timerObj;

        //Resets the scanner to its default settings
        protected bool setDefaults()
        {
            // Maps only a zero status to true. Any other status, including library error codes,
            // gives false with no exception, unlike SetParam with parameter 1007, which also calls
            // SetDefaults but wakes the scanner first and throws on known errors.
            bool retVal;

            if (Opticon.csp2.SetDefaults() == STATUS_OK)
            {
                retVal = true;
            }
            else
            {
                retVal = false;
            }

            return retVal;

        }

        public CS1504() : base()
        {
            // The columns are in the same order as the values ReadAll passes to Rows.Add:
            // timestamp, barcode data, code type id, then the port number, which the table stores
            // as a string.
            inhaltAll = new DataTable();
            inhaltAll.Columns.Add("scan.timestamp", typeof(System.DateTime));
            inhaltAll.Columns.Add("scan.barcode", typeof(string));
            inhaltAll.Columns.Add("scan.codetype", typeof(string));
            inhaltAll.Columns.Add("scan.comport", typeof(string));
            // Starting with wait false lets the first call that runs TimerWait proceed without
            // blocking.
            wait = false;
        }

        private void TimerStart()
        {
            // Waiting first means a timer that is still running is never replaced early, so a new
            // gap starts only after the previous one has ended.
            TimerWait();
            wait = true;
            // A due time of 1000 ms and a period of -1 make a one-shot timer, so TimerCall runs
            // once about a second later and clears wait. Example: pAnzahlSaetze reads at t=0, so a
            // GetTime at t=0.3 s spins in TimerWait until about t=1.0 s.
            timerObj = new System.Threading.Timer(TimerCall, null, 1000, -1);

        }

        private void TimerWait()
        {
            // Polls every 50 ms rather than blocking on an event. The calling thread stays in this
            // loop for up to about one second after the last TimerStart.
            while (wait)
            {
                System.Threading.Thread.Sleep(50);
            }
        }

        private void TimerCall(object state)
        {
            wait = false;
        }

        //Clears the barcode buffer in the scanner 
        public override bool ClearData()
        {
            bool retVal;
            // Waits for any pending gap and then starts a new one, so a following read or
            // parameter call is held back for another second.
            TimerWait();
            int stat = Opticon.csp2.ClearData();
            TimerStart();

            // Only the four listed errors throw; other non-zero statuses such as BAD_PARAM give
            // false.
            switch (stat)
            {
                case STATUS_OK:
                    retVal = true;
                    break;
                case COMMUNICATIONS_ERROR:
                    throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                case INVALID_COMMAND_NUMBER:
                    throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                case RECEIVED_CHARACTER_ERROR:
                    throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                case GENERAL_ERROR:
                    throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                default:
                    retVal = false;
                    break;
            }
            return retVal;
        }

        //Closes the com port conenction to the scanner 
        public override bool CloseConn()
        {
            bool retVal;

            // This call does not go through TimerWait, so it can run while a gap is still pending.
            int stat = Opticon.csp2.Restore();


            switch (stat)
            {
                case STATUS_OK:
                    retVal = true;
                    break;
                case COMMUNICATIONS_ERROR:
                    throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                case INVALID_COMMAND_NUMBER:
                    throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                case RECEIVED_CHARACTER_ERROR:
                    throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                case GENERAL_ERROR:
                    throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                default:
                    retVal = false;
                    break;
            }
            return retVal;

        }

        //Checks if there is data in the scanner, only works with poll sync comtype 
        public override bool DataAvailable()
        {
            bool retVal;
            var stat = Opticon.csp2.DataAvailable();

            // Any status other than the two data values and the four known errors throws. False is
            // therefore returned only for NO_DATA_AVAILABLE, never for an error.
            switch (stat)
            {
                case DATA_AVAILABLE:
                    retVal = true;
                    break;
                case NO_DATA_AVAILABLE:
                    retVal = false;
                    break;
                case COMMUNICATIONS_ERROR:
                    throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                case INVALID_COMMAND_NUMBER:
                    throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                case RECEIVED_CHARACTER_ERROR:
                    throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                case GENERAL_ERROR:
                    throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                default:
                    throw new ScannerException("Unbekannte Fehler");
            }
            return retVal;

        }

        //Reads a parameter of the scanner
        public override string GetParam(int param)
        {
            string retVal;

            int stat = 0;
            string strWert = null;

            // The case taken decides both the buffer used and how the status is judged below.
            // Every param without its own case is read as a one-byte value.
            switch (param)
            {
                case SerialParameters.LOCAL_ID: // device id
                    TimerWait();
                    // ReadData runs first and restarts the gap timer. Only a non-negative ReadData
                    // result leads to the device id query.
                    stat = Opticon.csp2.ReadData();
                    TimerStart();
                    if (stat >= 0)
                    {
                        string deviceId = "";
                        stat = Opticon.csp2.GetDeviceId(ref deviceId);
                        strWert = deviceId;
                    }
                    // Forcing STATUS_OK means no error from ReadData or GetDeviceId ever throws
                    // here. If ReadData fails, the method returns null.
                    stat = STATUS_OK;
                    break;
                case 1008:

                    var sBuilder = new System.Text.StringBuilder();
                    // Unlike case 1013, the raw status is kept here. Only an exact zero from
                    // GetDllVersion counts as success; any other value reaches the error switch.
                    stat = Opticon.csp2.GetDllVersion(sBuilder, 20);
                    strWert = sBuilder.ToString();

                    break;
                case 1013: // dll version
                    var sbuilder = new System.Text.StringBuilder();
                    // Any non-negative status from GetDllVersion is treated as success and
                    // normalised to STATUS_OK before the check below.
                    stat = Opticon.csp2.GetDllVersion(sbuilder, 20);
                    if (stat >= 0)
                    {
                        strWert = sbuilder.ToString();
                        stat = STATUS_OK;
                    }
                    break;
                case 38: // scanner name
                    // No TimerStart follows here, so this case waits out an earlier gap but does
                    // not start a new one. The same holds for the default case.
                    TimerWait();
                    Opticon.csp2.WakeUp();
                    byte[] b = new byte[32];
                    // Reads 32 bytes, which BytesToString turns into 16 UTF-16 characters. Trim
                    // does not remove NUL characters, so the Replace is what drops the trailing
                    // NULs of a name shorter than 16 characters.
                    stat = Opticon.csp2.GetParam(38, b, b.Length);
                    strWert = BytesToString(b).Trim();
                    strWert = strWert.Replace("\0", "");
                    break;

                default:
                    TimerWait();
                    Opticon.csp2.WakeUp();
                    byte[] bytes = new byte[10];
                    // Requests one byte into a zeroed 10-byte buffer, and ToInt32 reads the first
                    // four bytes. On a little-endian machine the result is that byte's value, 0 to
                    // 255; for example, a byte of 5 gives "5".
                    stat = Opticon.csp2.GetParam(param, bytes, 1);
                    strWert = BitConverter.ToInt32(bytes, 0).ToString();

                    break;
            }

            // Every case ends at this check. Only STATUS_OK returns the value; any other status,
            // including unlisted positive ones, throws.
            if (stat == STATUS_OK)
            {
                retVal = strWert;
            }
            else
            {
                switch (stat)
                {
                    case COMMUNICATIONS_ERROR:
                        throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                    case BAD_PARAM:
                        throw new ScannerException("Scanner meldet einen falschen Parameter");
                    case SETUP_ERROR:
                        throw new ScannerException("Scanner meldet einen Fehler in der Installation");
                    case INVALID_COMMAND_NUMBER:
                        throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                    case COMMAND_LRC_ERROR:
                        throw new ScannerException("Scanner meldet einen LRC Fehler");
                    case RECEIVED_CHARACTER_ERROR:
                        throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                    case GENERAL_ERROR:
                        throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                    case FILE_NOT_FOUND:
                        throw new ScannerException("Scanner meldet: Datei wurde nicht gefunden.");
                    case ACCESS_DENIED:
                        throw new ScannerException("Scanner meldet: Zugriff verweigert");
                    default:
                        throw new ScannerException("Unbekannter Fehler");

                }
            }

            return retVal;

        }

        //Converts the Parameter data that comes from the scanner(as byte array) to a string    
        protected string BytesToString(byte[] bytes)
        {
            // value to return
            char[] charArr = new char[(int)Math.Round(System.Convert.ToDouble(bytes.Length) / 2 - 1) + 1];
            // The char array has one slot per two bytes, rounded. 32 bytes give 32/2-1 = 15, plus
            // 1 = 16 slots. 5 bytes give 1.5, which Math.Round turns into 2, plus 1 = 3 slots, of
            // which only 2 are filled and the last stays NUL.
            char uniCode;
            byte[] twoByteArr = new byte[2];

            // Steps through whole byte pairs, so a trailing odd byte is skipped. Each pair is
            // decoded with BitConverter.ToChar in the machine's byte order, the same order
            // StringToBytes writes, so the two methods round-trip.
            for (int i = 0, loopTo = bytes.Length - 2; i <= loopTo; i += 2)
            {
                Array.ConstrainedCopy(bytes, i, twoByteArr, 0, 2);
                uniCode = BitConverter.ToChar(twoByteArr, 0);
                charArr[(int)Math.Round(i / 2d)] = uniCode;
            }

            return new string(charArr);

        }

        //Opens the scanner connection for use 
        public override bool OpenConn()
        {
            bool retVal;

            // pComPort is the value set through Init, "0" if no port was ever assigned. It is
            // converted back to an int for the library call.
            long statusCode = Opticon.csp2.Init(Conversions.ToInteger(pComPort));

            // Subtracting -2 shifts the status up by 2. Case 2 is a status of 0 (success), case 0
            // is -2 (BAD_PARAM, a wrong port) and case 1 is -1 (the port could not be activated);
            // any other status returns false.
            switch (statusCode - -2L)
            {
                case 2L:
                    {
                        retVal = true;
                        break;
                    }
                case 0L:
                    {
                        throw new ScannerException("Es wurde ein falscher COM-Port übergeben");
                    }
                case 1L:
                    {
                        throw new ScannerException("COM Port " + pComPort + " konnte nicht aktiviert werden");
                    }
                default:
                    {
                        retVal = false;
                        break;
                    }
            }

            return retVal;

        }


        //Gets the number of data sets that are now in the scanners barcode buffer
        public override int pAnzahlSaetze
        {
            get
            {
                // Waits out any pending gap, then restarts it after ReadData, so every read of
                // this property delays the next timed call by about a second.
                TimerWait();
                int retVal;
                int stat = Opticon.csp2.ReadData();
                TimerStart();
                // A positive status is the record count, zero means an empty buffer, and every
                // negative status throws. For example, a status of 12 returns 12.
                if (stat > 0)
                {
                    retVal = stat;
                }
                else
                {
                    switch (stat)
                    {
                        case STATUS_OK:
                            retVal = 0;
                            break;
                        case COMMUNICATIONS_ERROR:
                            throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                        case INVALID_COMMAND_NUMBER:
                            throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                        case RECEIVED_CHARACTER_ERROR:
                            throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                        case GENERAL_ERROR:
                            throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                        default:
                            throw new ScannerException("Unbekannter Fehler");

                    }
                }
                return retVal;
            }
        }

        public override int pComBaud
        {
            get
            {

                // Always 9600 once Init has run; the empty setter means assignments have no
                // effect.
                return baudRate;

            }
            set
            {
            }
        }

        //Is not supported
        public override SerialParameters pComParameter
        {
            get
            {
                // No serial parameter object is exposed, and the setter discards assigned values.
                return null;
            }
            set
            {

            }
        }

        //sets the com port number
        public override string pComPort
        {
            get
            {

                // Returns "0" before any port is assigned and "-1" after a rejected assignment.
                return Conversions.ToString(comPort);

            }
            set
            {
                // Accepts 1 through 16. "3" stores 3, while "17" or "0" stores -1 and then throws.
                // A non-numeric string makes Conversions.ToInteger throw before the range check.
                if ((Conversions.ToInteger(value) > 0) & (Conversions.ToInteger(value) <= 16))
                {
                    comPort = Conversions.ToInteger(value);
                }
                else
                {
                    comPort = -1;
                    throw new WrongParameterException("COM-Port ungültig");
                }

            }
        }



        //Turns the debugging mode on or off
        public override bool pDebugging
        {
            get
            {
                return debugging;
            }
            set
            {
                int stat;
                if (value)
                {
                    stat = Opticon.csp2.SetDebugMode(PARAM_ON);
                }
                else
                {
                    stat = Opticon.csp2.SetDebugMode(PARAM_OFF);
                }

                // The cached flag changes only on success, so after an exception pDebugging still
                // reports the previous mode.
                switch (stat)
                {
                    case STATUS_OK:
                        debugging = value;
                        break;
                    case FILE_NOT_FOUND:
                        throw new ScannerException("Scanner meldet: Datei wurde nicht gefunden.");
                    default:
                        throw new ScannerException("Unbekannter Fehler");
                }
            }
        }

        //Returns the data read from the scanner
        public override DataTable pInhaltAll
        {
            get
            {
                return inhaltAll;
            }
        }

        //Empty this function is only available for bluetooth scanners 
        public override bool Polling(bool @switch)
        {
            // Always reports that polling could not be switched, whatever the argument.
            return false;
        }

        //Empty this function is only available for bluetooth scanners 
        public override int pPollingIntervall
        {
            get
            {
                return 0;
            }
            set
            {
            }
        }

        //Empty this function is only available for bluetooth scanners 
        public override byte[] pRawData
        {
            get
            {
                return null;
            }
        }

        //Reads all data in the barcode buffer and appends it to the datatable
        public override bool ReadAll()
        {
            bool retVal;

            var isError = false;
            int anzahl = pAnzahlSaetze;

            if (anzahl > 0)
            {
                // Rows are cleared only when the scanner reports records. With an empty buffer the
                // previous result stays in the table and the method returns false.
                inhaltAll.Rows.Clear();
                int statusCode;
                // One packet is reused for every index and filled through a ref argument, so any
                // field GetPacket leaves unset keeps the value from the previous record.
                Opticon.csp2.BarCodeDataPacket pBarcodePacket = new Opticon.csp2.BarCodeDataPacket();
                for (int i = 0, loopTo = anzahl - 1; i <= loopTo; i++)
                {
                    try
                    {
                        // Indexes run from 0 to count-1, matching the count returned by
                        // pAnzahlSaetze.
                        statusCode = Opticon.csp2.GetPacket(ref pBarcodePacket, i);
                    }
                    catch (Exception ex)
                    {
                        // An exception from GetPacket does not stop the loop. The row is still
                        // added with a fixed placeholder timestamp, and isError makes the method
                        // throw once all records are processed.
                        statusCode = STATUS_OK;
                        pBarcodePacket.dtTimestamp = Conversions.ToDate("01/01/2009 12:00:00");
                        isError = true;
                    }


                    // Zero or positive statuses add a row, with the int port number stored in the
                    // string column.
                    if (statusCode >= STATUS_OK)
                    {
                        inhaltAll.Rows.Add(pBarcodePacket.dtTimestamp, pBarcodePacket.strBarData, pBarcodePacket.strId, comPort);
                    }
                    else
                    {
                        switch (statusCode)
                        {
                            case COMMUNICATIONS_ERROR:
                                throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                            case INVALID_COMMAND_NUMBER:
                                throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                            case RECEIVED_CHARACTER_ERROR:
                                throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                            case GENERAL_ERROR:
                                throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                            default:
                                // An unlisted negative status ends the loop early with false and
                                // leaves the rows added so far in the table.
                                retVal = false;
                                return retVal;
                        }
                    }
                }
                if (isError)
                {
                    // The rows collected in the loop stay in the table even though this throws.
                    throw new ScannerException("LOW POWER");
                }
                retVal = true;
            }
            else
            {
                retVal = false;
            }
            return retVal;

        }

        //Sets a parameter
        public override bool SetParam(int param, string wert)
        {
            bool retVal;

            int stat = 0;
            //this is that the scanner can work with the parameter, it saves the passed value as a byte array
            byte[] bytes;
            //the scanner name is max. 32 long
            if (param == 38)
            {
                // The scanner name is packed as two bytes per character, so the 32-byte limit
                // checked below allows at most 16 characters.
                bytes = StringToBytes(wert);
            }
            else
            {
                // Every other parameter, 1007 included, must parse as an int; otherwise int.Parse
                // throws FormatException before anything is sent. The value is sent as four bytes,
                // so "1" becomes 01 00 00 00 on a little-endian machine.
                bytes = BitConverter.GetBytes(int.Parse(wert));
            }

            switch (param)
            {

                case 38: // scanner name
                    // Example: "Kasse" gives 10 bytes and is sent, while a 17-character name gives
                    // 34 bytes and is rejected.
                    if (bytes.Length <= 32)
                    {
                        TimerWait();
                        Opticon.csp2.WakeUp();
                        stat = Opticon.csp2.SetParam(38, bytes, bytes.Length);
                    }
                    else
                    {
                        throw new WrongParameterException("Die Daten, die übergeben wurden, sind zu gross.");
                    }
                    break;
                // The value passed with 1007 is parsed but not sent; the scanner is reset through
                // SetDefaults instead.
                case 1007: // reset to defaults
                    TimerWait();
                    Opticon.csp2.WakeUp();
                    stat = Opticon.csp2.SetDefaults();
                    break;
                default:
                    TimerWait();
                    Opticon.csp2.WakeUp();
                    // Each path calls TimerWait and WakeUp before talking to the scanner, but none
                    // restarts the gap timer.
                    stat = Opticon.csp2.SetParam(param, bytes, bytes.Length);
                    break;
            }

            // Only STATUS_OK returns true. Any unlisted status, such as a positive value other
            // than 2 or 5, gives false without throwing.
            switch (stat)
            {
                case STATUS_OK:
                    retVal = true;
                    break;
                case COMMUNICATIONS_ERROR:
                    throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                case BAD_PARAM:
                    throw new ScannerException("Scanner meldet einen falschen Parameter");
                case SETUP_ERROR:
                    throw new ScannerException("Scanner meldet einen Fehler in der Installation");
                case INVALID_COMMAND_NUMBER:
                    throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                case COMMAND_LRC_ERROR:
                    throw new ScannerException("Scanner meldet einen LRC Fehler");
                case RECEIVED_CHARACTER_ERROR:
                    throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                case GENERAL_ERROR:
                    throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                case FILE_NOT_FOUND:
                    throw new ScannerException("Scanner meldet: Datei wurde nicht gefunden.");
                case ACCESS_DENIED:
                    throw new ScannerException("Scanner meldet: Zugriff verweigert");
                default:
                    retVal = false;
                    break;
            }
            return retVal;


        }

        //converts a string in a byte array 
        protected byte[] StringToBytes(string wert)
        {
            //converts the string that was passed in a seperat char for every letter 
            char[] charArr = wert.ToCharArray();
            //byte array for the return with 2 bytes per character
            byte[] bytes = new byte[(charArr.Length * 2 - 1) + 1];
            //loops through every char and writes its value in the byte array

            for (int i = 0, loopTo = charArr.Length - 1; i <= loopTo; i++)
            {
                // GetBytes(char) yields the two bytes of the UTF-16 code unit in machine byte
                // order, stored at positions 2i and 2i+1. "AB" becomes four bytes, and an empty
                // string gives an empty array.
                var byteArray = BitConverter.GetBytes(charArr[i]);
                bytes[2 * i] = byteArray[0];
                bytes[2 * i + 1] = byteArray[1];
            }

            return bytes;

        }

        //Sets the time of the scanner
        public override bool SetTime(DateTime datum)
        {
            bool retVal;

            // Called without TimerWait, so it can run while a gap is still pending.
            int stat = Opticon.csp2.SetTime(datum);

            switch (stat)
            {
                case STATUS_OK:
                    retVal = true;
                    break;
                case COMMUNICATIONS_ERROR:
                    throw new ScannerException("Scanner meldet einen Fehler in der Kommunikation");
                case INVALID_COMMAND_NUMBER:
                    throw new ScannerException("Scanner meldet eine ungültige Befehlsnummer");
                case RECEIVED_CHARACTER_ERROR:
                    throw new ScannerException("Scanner meldet ein fehlerhaftes empfangenes Zeichen");
                case GENERAL_ERROR:
                    throw new ScannerException("Scanner meldet einen allgemeinen Fehler");
                default:
                    retVal = false;
                    break;
            }

            return retVal;
        }

        //Gets the time of the scanner
        public override DateTime GetTime()
        {
            // If GetTime throws, the method returns a fixed placeholder date and shows a blocking
            // message box instead of passing the error on.
            var retVal = default(DateTime);
            TimerWait();
            Opticon.csp2.WakeUp();
            try
            {
                Opticon.csp2.GetTime(ref retVal);
            }
            catch (Exception ex)
            {
                retVal = Conversions.ToDate("01/01/2009 12:00:00");
                Interaction.Beep();
                Interaction.MsgBox("Scanner meldet schwache Batterie. Bitte wechseln Sie die Batterie und stellen die Uhrzeit neu.\r\nAchtung: Durch die schwache Batterie kann das Scan-Datum nicht korrekt dargestellt werden", MsgBoxStyle.Critical, "Warnung");
            }

            return retVal;

        }


        //Initializes the scanner for use as a UART/RS232 connection
        public override void Init(string comPort, int baudRate, IDelegates delegates = null, SerialParameters serialPrameters = null)
        {
            // The baudRate argument is not stored; the rate is fixed at 9600. Assigning through
            // pComPort applies its 1-to-16 check, so an invalid port throws
            // WrongParameterException from here.
            this.baudRate = 9600;
            this.pComPort = comPort;
            this.delegates = delegates;
        }

        //sets multiple parameters at once
        public override bool SetMultParam(Dictionary<int, string> paramValues)
        {

            bool retVal = true;
            // An empty dictionary throws. Otherwise parameters are sent in the dictionary's
            // enumeration order.
            if (paramValues.Count > 0)
            {
                foreach (KeyValuePair<int, string> pair in paramValues)
                {

                    // Stops at the first parameter that returns false, so later ones are not sent.
                    // An exception from SetParam also ends the loop, with earlier parameters
                    // already applied.
                    if (!SetParam(pair.Key, pair.Value))
                    {
                        retVal = false;
                        break;
                    }
                }
            }
            else
            {
                throw new WrongParameterException("Es wurden keine Parameter übergeben!");
            }
            return retVal;


        }

        //returns the driver name, so that the ports of the scanner can be found in the driver search
        public override string GetDriverName()
        {
            return DRIVER_NAME;
        }

        //returns a list with all usable ports
        public override string[] GetPortNames()
        {
            string[] pPortnames;
            ManagementObjectCollection pPorts;
            try
            {
                // Lists only serial ports with ConfigManagerErrorCode 0, which WMI uses for
                // devices that are working.
                var deviceName = new ManagementObjectSearcher("root\\CIMV2", "SELECT * FROM Win32_SerialPort WHERE ConfigManagerErrorCode = 0");
                pPorts = deviceName.Get();
                // Sized for every port found, then trimmed to the matches once the loop is done.
                pPortnames = new string[pPorts.Count - 1 + 1];
                object i = 0;
                using (var loopTo = pPorts.GetEnumerator())
                {
                    while (loopTo.MoveNext())
                    {
                        var port = (ManagementObject)loopTo.Current;
                        // Matches on a substring of Description and records the port's DeviceID.
                        if (port["Description"].ToString().Contains(GetDriverName()))
                        {
                            pPortnames[Conversions.ToInteger(i)] = port["DeviceID"].ToString();
                            i = Operators.AddObject(i, 1);
                        }
                    }
                }
                // CopyArray keeps the first i entries. For example, 3 ports with 1 match give a
                // one-element array, and no match gives an empty array.
                pPortnames = (string[])Utils.CopyArray(pPortnames, new string[Conversions.ToInteger(i)]);
                return pPortnames;
            }
            catch (ManagementException ex)
            {
                // WMI failures are wrapped so callers only handle PortNotFoundException, with the
                // original exception kept as the inner exception.
                throw new PortNotFoundException("Ports konnten nicht ermittelt werden!", ex);
            }


        }
    }
}
