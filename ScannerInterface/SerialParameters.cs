using System.IO.Ports;

namespace ScannerInterface
{
    /// <summary>Serial settings a host hands to Init; -1 in an int keeps the port's own value.</summary>
    public class SerialParameters
    {
        /// <summary>GetParam key of the device id.</summary>
        public const int LOCAL_ID = 1002;

        // Numbered like System.IO.Ports' Handshake, Parity and StopBits, which the properties hold.
        public enum spHandshake { Keine, XONOFF, RTSXONOFF, RTSXONOFFXONOFF }
        public enum spParity { None, Odd, Even, Mark, Space }
        public enum spStopBits { None, One, Two, OneAndHalf }

        public int spDataBits = -1;
        public int spReadBufferSize = -1;
        public int spReadTimeout = -1;
        public bool spDiscardNull;
        public bool spDTREnable;
        public bool spRTSEnable;
        public Handshake spHandshakeProtocol = Handshake.None;
        public Parity spParityBit = Parity.None;
        public StopBits spStopBitsKind = StopBits.One;
    }
}
