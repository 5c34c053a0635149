/*
 * Collects scan records from an MQTT broker into a twelve-column DataTable that callers read
 * through pInhaltAll. Init builds the table, and it must run before ReadAll, which otherwise finds
 * inhaltAll null. ReadAll clears the table, connects, subscribes to one topic and waits until
 * messages stop arriving, then disconnects. MqttMessageReceived runs for each published message,
 * splits it into lines, and adds one row per valid line. The two methods share inhaltAll and
 * messageCount; most serial-port members are stubs.
 */
using ScannerInterface;
using System;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.Threading;
using uPLibrary.Networking.M2Mqtt;
using uPLibrary.Networking.M2Mqtt.Messages;

public class OPNLAN : CollectorAdapter
{
    #region COMMON FIELDS

    bool debugging = false;
    DataTable inhaltAll = null;
    /// <summary>
    /// Counts received messages, not rows. Starting at 1 makes the first check in ReadAll differ
    /// from its lastCount of 0.
    /// </summary>
    int messageCount = 1;
    public override bool pDebugging { get => debugging; set => debugging = value; }
    public override DataTable pInhaltAll { get => inhaltAll; }
    /// <summary>
    /// Reads the row count of inhaltAll, so reading it before Init throws a NullReferenceException.
    /// </summary>
    public override int pAnzahlSaetze { get => this.pInhaltAll.Rows.Count; }
    #endregion

    #region SCANNER INTERFACE METHODS/ PROPERTIES

    /// <summary>
    /// Only LOCAL_ID has a value; any other parameter throws ScannerException.
    /// </summary>
    public override string GetParam(int param)
    {
        //Params sind festgelegt
        switch (param)
        {
            case SerialParameters.LOCAL_ID:
                return "0000000000OPNLAN"; 

            default:
                throw new ScannerException("Wrong parameter.");
        }
    }

    /// <summary>
    /// Ignores every argument. The column order matters because MqttMessageReceived fills rows by
    /// index 0 to 11, with field n going to column n.
    /// </summary>
    public override void Init(string comPort, int baudRate, IDelegates delegates = null, SerialParameters serialPrameters = null)
    {
        inhaltAll = new DataTable();
        inhaltAll.Columns.Add("scan.transfertimestamp", typeof(DateTime));
        inhaltAll.Columns.Add("scan.opnreaddate", typeof(DateTime));
        inhaltAll.Columns.Add("scan.opnserialnumber", typeof(string));
        inhaltAll.Columns.Add("scan.opnscratchpad", typeof(string));
        inhaltAll.Columns.Add("scan.opncomport", typeof(string));
        inhaltAll.Columns.Add("scan.opnfirmwareversion", typeof(string));
        inhaltAll.Columns.Add("scan.scantimestamp", typeof(DateTime));
        inhaltAll.Columns.Add("scan.barcode", typeof(string));
        inhaltAll.Columns.Add("scan.barcodetype", typeof(string));
        inhaltAll.Columns.Add("scan.dockstandort", typeof(string));
        inhaltAll.Columns.Add("scan.dockbereich", typeof(string));
        inhaltAll.Columns.Add("scan.dockname", typeof(string));

    }

    /// <summary>
    /// Returns true without doing anything; ReadAll opens and closes its own broker connection.
    /// </summary>
    public override bool OpenConn() { return true; }

    public override bool CloseConn() { return true; }

    #region NOTIMPL

    /// <summary>
    /// Members in this region either return fixed defaults (0, empty string, null) with setters
    /// that discard the value, or throw NotImplementedException.
    /// </summary>
    public override bool ClearData() { throw new NotImplementedException(); }

    public override bool DataAvailable() { throw new NotImplementedException(); }

    public override int pComBaud { get => 0; set { } }

    public override string pComPort { get => ""; set { } }

    public override SerialParameters pComParameter { get => null; set { } }

    public override string GetDriverName() { throw new NotImplementedException(); }

    public override string[] GetPortNames() { throw new NotImplementedException(); }

    public override DateTime GetTime() { throw new NotImplementedException(); }

    public override int pPollingIntervall { get => 0; set { } }

    public override bool Polling(bool @switch) { throw new NotImplementedException(); }

    public override byte[] pRawData { get => null; }

    public override bool SetMultParam(Dictionary<int, string> paramValues) { throw new NotImplementedException(); }

    public override bool SetParam(int param, string wert) { throw new NotImplementedException(); }

    public override bool SetTime(DateTime datum) { throw new NotImplementedException(); }

    #endregion
    #endregion

    #region SONDERFUNKTIONEN

    /// <summary>
    /// Replaced with a new client on each ReadAll call.
    /// </summary>
    MqttClient mqttClient;

    public override bool ReadAll()
    {
        //holt die Daten ueber mqtt, uebersetzt sie ins interne Format und fuegt sie dem internen DatenArray(inhaltAll) hinzu
        try
        {
            // Removes the rows from the previous call but keeps the columns that Init created.
            inhaltAll.Clear();
            string mqttClientId = "DeviceCommunicatorOpnLanClientId";
            // Setting OPNLAN_BROKER (environment): the broker's address, by default 192.168.91.49.
            string mqttBrokerIP = Environment.GetEnvironmentVariable("OPNLAN_BROKER") ?? "192.168.91.49";
            string user = "";
            string password = "";
            bool withSSL = false;
            ushort maxWaitInSec = 10;

            mqttClient = new MqttClient(mqttBrokerIP);
            mqttClient.MqttMsgPublishReceived += MqttMessageReceived;
            // Connect first: a client can't subscribe while disconnected. Any exception leads to
            // the false return.
            mqttClient.Connect(mqttClientId, user, password, withSSL, maxWaitInSec);
            // QoS 2 asks the broker to deliver each message exactly once.
            mqttClient.Subscribe(new[] { "ixsania/opndock/scan" }, new byte[] { MqttMsgBase.QOS_LEVEL_EXACTLY_ONCE });
            int lastCount = 0;

            // Polls once per second: the loop ends only after a full second in which no message
            // raised messageCount. At least one second always passes, since lastCount starts at 0
            // and messageCount at 1.
            while (true)
            {
                if (lastCount == messageCount)
                {
                    break;
                }
                lastCount = messageCount;
                Thread.Sleep(1000);
            }
            // Runs only when the wait loop ends; on an exception the catch block returns without
            // disconnecting.
            mqttClient.Disconnect();

            return true;
        }
        catch (Exception ex)
        {
            string internalErrorMessage = ex.Message;
            if (ex.InnerException != null)
            {
                internalErrorMessage += " / " + ex.InnerException.Message;
            }
            // Any failure, such as a connect timeout, is reported only as false, and rows added
            // before the failure stay in the table.
            return false;
        }

    }

    private void MqttMessageReceived(object sender, MqttMsgPublishEventArgs e)
    {
        // Counted before parsing, so a message with no usable lines still keeps ReadAll waiting
        // another second.
        messageCount++;
        var receivedMessage = (Encoding.UTF8.GetString(e.Message));
        // Splits only on CRLF and drops empty lines. A message using bare LF stays one line and
        // usually fails the field check.
        var lines = receivedMessage.Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries);
        foreach (var line in lines)
        {
            // Any line that contains this text is treated as a header and skipped.
            if (line.Contains("TransferDate"))//Überschrift
            {
                continue;
            }
            else
            {
                var inhaltMqtt = line.Split(';');
                // Lines with fewer than 12 semicolon fields are skipped. Fields after the twelfth
                // are ignored, so a line with 13 fields still fills all 12 columns.
                if (inhaltMqtt.Length < 12)
                {
                    continue;
                }

                DateTime transferTimestamp;
                DateTime readDate;
                DateTime scanTimestamp;
                // Fields 0, 1 and 6 are parsed with the current culture. If any one of them fails,
                // the whole line is dropped and no partial row is added.
                if (!DateTime.TryParse(inhaltMqtt[0], out transferTimestamp)
                    || !DateTime.TryParse(inhaltMqtt[1], out readDate)
                    || !DateTime.TryParse(inhaltMqtt[6], out scanTimestamp))
                {
                    continue;
                }

                DataRow newRow = inhaltAll.NewRow();
                newRow[0] = transferTimestamp;
                newRow[1] = readDate;
                newRow[2] = inhaltMqtt[2];
                newRow[3] = inhaltMqtt[3];
                newRow[4] = inhaltMqtt[4];
                newRow[5] = inhaltMqtt[5];
                newRow[6] = scanTimestamp;
                newRow[7] = inhaltMqtt[7];
                newRow[8] = inhaltMqtt[8];
                newRow[9] = inhaltMqtt[9];
                newRow[10] = inhaltMqtt[10];
                newRow[11] = inhaltMqtt[11];
                    
                // Rows are added in the order the lines appear in each message, across every
                // message received during one ReadAll.
                inhaltAll.Rows.Add(newRow);
            }
        }

    }
    #endregion
}
