using System;
using System.Collections.Generic;
using System.Data;

namespace ScannerInterface
{
    /// <summary>Base of every scanner driver; the host program talks to a driver only through these members.</summary>
    public abstract class CollectorAdapter
    {
        public abstract void Init(string comPort, int baudRate, IDelegates delegates = null, SerialParameters serialPrameters = null);
        public abstract bool OpenConn();
        public abstract bool CloseConn();
        public abstract bool ReadAll();
        public abstract bool ClearData();
        public abstract bool DataAvailable();
        public abstract string GetDriverName();
        public abstract string[] GetPortNames();
        public abstract string GetParam(int param);
        public abstract bool SetParam(int param, string wert);
        public abstract bool SetMultParam(Dictionary<int, string> paramValues);
        public abstract DateTime GetTime();
        public abstract bool SetTime(DateTime datum);
        public abstract bool Polling(bool @switch);
        public abstract int pComBaud { get; set; }
        public abstract string pComPort { get; set; }
        public abstract SerialParameters pComParameter { get; set; }
        public abstract bool pDebugging { get; set; }
        public abstract int pPollingIntervall { get; set; }
        public abstract int pAnzahlSaetze { get; }
        public abstract DataTable pInhaltAll { get; }
        public abstract byte[] pRawData { get; }
    }

    /// <summary>A handheld terminal that also exchanges files.</summary>
    public abstract class TerminalAdapter : CollectorAdapter
    {
        public abstract bool GetFile(string quellPfad, string zielPfad, bool delete);
        public abstract bool SendFile(string quellPfad, string zielPfad, bool delete);
    }

    /// <summary>A cable scanner that pushes each scan, ended by pSuffix, on its own; its rows are in pInhaltAll while DataReceived runs.</summary>
    public abstract class CableAdapter : CollectorAdapter
    {
        public abstract string pSuffix { get; set; }
        public override bool ReadAll() { return true; }
        public override bool DataAvailable() { return pAnzahlSaetze > 0; }
        public override int pAnzahlSaetze { get { return pInhaltAll.Rows.Count; } }
        public override string GetParam(int param) { throw new NotSupportedException(); }
        public override bool SetParam(int param, string wert) { throw new NotSupportedException(); }
        public override bool SetMultParam(Dictionary<int, string> paramValues) { throw new NotSupportedException(); }
        public override DateTime GetTime() { throw new NotSupportedException(); }
        public override bool SetTime(DateTime datum) { throw new NotSupportedException(); }
        public override bool Polling(bool @switch) { return false; }
        public override bool pDebugging { get; set; }
        public override int pPollingIntervall { get; set; }
        public override byte[] pRawData { get { return null; } }
    }

    /// <summary>Callbacks of the host: a polling tick, and a scan pushed by a cable device.</summary>
    public interface IDelegates
    {
        void PollingEvent();
        void DataReceived();
    }
}
