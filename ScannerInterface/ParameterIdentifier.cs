/*
 * Integer keys naming the general device parameters that hosts pass to GetParam and SetParam, and
 * use as dictionary keys for SetMultParam.
 */
namespace ScannerInterface
{
    /// <summary>Keys of the general device parameters for GetParam/SetParam.</summary>
    public static class ParameterIdentifier
    {
        /// <summary>
        /// The keys run from 1 to 60 without gaps or repeats, and SerialParameters.LOCAL_ID, 1002,
        /// lies outside this range. Being const, the values are copied into callers at compile
        /// time, so renumbering one needs every caller rebuilt.
        /// </summary>
        public const int AP_ComBaud = 1, AP_Holeutf8 = 2, AP_OpMode = 3, AP_Led = 4, AP_Kopfzeilen = 5, AP_G1 = 6,
            AP_ScanAlsTast = 7, AP_ScanAlsTastSort = 8, AP_CharConv = 9, AP_ReadPause = 10, AP_LeseGeschw = 11,
            AP_ScanAlsTastMerker = 12, AP_ScanAlsTastMerkerWennVorh = 13, AP_Pin1Pos = 14, AP_Pin1Mode = 15,
            AP_Pin1Go = 16, AP_Pin2Mode = 17, AP_Pin2Go = 18, AP_Pin3Mode = 19, AP_Pin3Go = 20, AP_Pin4Mode = 21,
            AP_Pin4Go = 22, AP_UhrAnz = 23, AP_Trennzeichen = 24, AP_FehlerToene = 25, AP_Intervall = 26, AP_G2 = 27,
            AP_G3 = 28, AP_G4 = 29, AP_G5 = 30, AP_G6 = 31, AP_KeepAlive = 32, AP_Wlan = 33, AP_WlanProto = 34,
            AP_DHCP = 35, AP_Role = 36, AP_FTP = 37, AP_Telnet = 38, AP_Service = 39, AP_ComPort = 40,
            AP_KomAdr = 41, AP_OmniMode = 42, AP_Timeout_USB = 43, AP_WlanSSID = 44, AP_WlanGateway = 45,
            AP_WlanIP = 46, AP_WlanNetmask = 47, AP_WlanChannel = 48, AP_MAC_Addr = 49, AP_VendorString = 50,
            AP_ProductString = 51, AP_DebugOutput = 52, AP_ClientDestAddr = 53, AP_ClientDestPort = 54,
            AP_WlanClientSSID = 55, AP_WlanClientChannel = 56, AP_G1_Client = 57, AP_G2_Client = 58,
            AP_DLLARRAY_length_header = 59, AP_DLLARRAY_header = 60;
    }
}
