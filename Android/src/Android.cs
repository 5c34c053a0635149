using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Data;
using System.Collections.Generic;
using ScannerInterface;

public class Android : TerminalAdapter
{
    #region private member

    /// <summary>
    /// Anzahl der Spalten des gelesenen Datensatzes
    /// Default = 30
    /// </summary>
    private const int COLUMN_COUNT = 30;
    private DataTable inhaltAll = null;

    #endregion

    #region Anlegen der grundlegenden Klassen

    /// <summary>
    /// Konstruktor
    /// </summary>
    public Android()
    {

        // Column layout is one text column, one DateTime column and 29 further text columns, 31 in
        // all; ReadAll fills them by index, so the order matters.
        inhaltAll = new DataTable();
        inhaltAll.Columns.Add("scan.barcode", typeof(string));
        inhaltAll.Columns.Add("scan.timestamp", typeof(DateTime));

        for (int i = 1; i < COLUMN_COUNT; i++)
        {
            inhaltAll.Columns.Add("scan.field" + i.ToString(), typeof(string));
        }

    }
    #endregion

    #region ITerminalProperties

    /// <summary>
    /// Rohausgabe
    /// </summary>
    public override byte[] pRawData { get { throw new NotImplementedException(); } }

    /// <summary>
    /// Kanalparameter
    /// Baudrate
    /// Für das Android-Gerät ohne Bedeutung
    /// </summary>
    public override int pComBaud { get { return 1; } set { } }

    /// <summary>
    /// Kanalparameter
    /// COM-Port
    /// Für das Android-Gerät ohne Bedeutung
    /// </summary>
    public override string pComPort { get { return ""; } set { } }

    /// <summary>
    /// Kanalparameter
    /// Für das Android-Gerät ohne Bedeutung
    /// </summary>
    public override SerialParameters pComParameter { get { throw new NotImplementedException(); } set { throw new NotImplementedException(); } }

    /// <summary>
    /// Debugging
    /// Wird für Android nicht benötigt
    /// </summary>
    public override bool pDebugging { get { throw new NotImplementedException(); } set { throw new NotImplementedException(); } }

    /// <summary>
    /// Abfrageintervall
    /// Wird für Android nicht benötigt
    /// </summary>
    public override int pPollingIntervall { get { throw new NotImplementedException(); } set { throw new NotImplementedException(); } }

    /// <summary>
    /// Rückgabe der Tabelle, welche alle Sätze enthällt.
    /// </summary>
    public override DataTable pInhaltAll { get { return inhaltAll; } }

    /// <summary>
    /// Anzahl der vorhandenen Datensätze in der Tabelle INHALTALL
    /// </summary>
    public override int pAnzahlSaetze { get { return pInhaltAll.Rows.Count; } }

    #endregion

    #region Connection

    /// <summary>
    /// Schließen der Verbindung
    /// </summary>
    /// <returns></returns>
    public override bool CloseConn()
    {
        // No connection is held, since each adb call is its own process; opening and closing
        // therefore always succeed.
        return true;
    }

    /// <summary>
    /// Abfrage, ob Daten angekommen sind.
    /// </summary>
    /// <returns></returns>
    public override bool DataAvailable()
    {
        throw new ScannerException("Function DataAvailable not available");
    }

    /// <summary>
    /// Öffnen der Verbindung
    /// </summary>
    /// <returns></returns>
    public override bool OpenConn()
    {
        return true;
    }

    /// <summary>
    /// Nicht verwendet
    /// </summary>
    /// <param name="switch"></param>
    /// <returns></returns>
    public override bool Polling(bool @switch)
    {
        throw new NotImplementedException();
    }

    /// <summary>
    ///Initialisierung  
    /// </summary>
    /// <param name="comPort"></param>
    /// <param name="baudRate"></param>
    /// <param name="delegates"></param>
    /// <param name="serialPrameters"></param>
    public override void Init(string comPort, int baudRate, IDelegates delegates = null,
        SerialParameters serialPrameters = null)
    {
    }

    #endregion

    #region SetParam

    /// <summary>
    /// Die Funktionalität kann durch Android nicht verwendet werden.
    /// </summary>
    /// <param name="param"></param>
    /// <param name="wert"></param>
    /// <returns></returns>
    public override bool SetParam(int param, string wert)
    {
        // Accepted and ignored, returning true so callers setting parameters do not fail.
        return true;
    }
    /// <summary>
    /// Die Funktionalität kann durch Android nicht verwendet werden.
    /// </summary>
    /// <param name="paramValues"></param>
    /// <returns></returns>
    public override bool SetMultParam(Dictionary<int, string> paramValues)
    {
        throw new NotImplementedException();
    }

    #endregion

    #region GetParam
    /// <summary>
    /// Parameter werden nicht abgefragt.
    /// </summary>
    /// <returns></returns>
    public override string GetDriverName()
    {
        throw new NotImplementedException();
    }


    /// <summary>
    /// Parameter werden nicht abgefragt.
    /// </summary>
    /// <returns></returns>
    public override string[] GetPortNames()
    {
        throw new NotImplementedException();
    }


    #endregion

    #region SetTime u. GetTime

    /// <summary>
    /// Setzen der Zeit durch die DLL.
    /// </summary>
    /// <param name="datum"></param>
    /// <returns></returns>
    public override bool SetTime(DateTime datum)
    {
        return false;
    }
    /// <summary>
    /// Lesen der Zeit durch die DLL.
    /// </summary>
    /// <returns></returns>
    public override DateTime GetTime()
    {
        throw new NotImplementedException();
    }
    #endregion GetTime


    #region Up/Download

    /// <summary>
    /// Leeren aller Daten im Verzeichnis des Terminals
    /// </summary>
    /// <returns></returns>
    public override bool ClearData()
    {
        string output;
        string args = "shell rm -f storage/emulated/0/Android/data/com.ixsania.pdacandroid/files/upload/*";
        string args2 = "shell rm -f storage/emulated/0/pdac/upload/*";
        try
        {
            // Both upload folders on the device are cleared; an error is only printed, and true is
            // always returned.
            output = ShellExecute("adb.exe", args);
            output = ShellExecute("adb.exe", args2);
        }
        catch (Exception ex)
        {
            output = ex.Message;
        }
        Debug.Print(output);
        return true;
    }

    /// <summary>
    /// Downloaden einer Datei vom Terminal
    /// </summary>
    /// <param name="sourcePath"></param>
    /// <param name="destinationPath"></param>
    /// <param name="delete"></param>
    /// <returns></returns>
    public override bool GetFile(string sourcePath, string destinationPath, bool delete)
    {
        try
        {
            // Paths relative to device storage get the storage root prepended; a sourcePath
            // without a leading "/" would be joined without a separator.
            if (!sourcePath.StartsWith("storage/emulated/0"))
            {
                sourcePath = "storage/emulated/0" + sourcePath;
            }

            sourcePath = sourcePath.Replace(@"\", "/");
            // A trailing backslash is removed because, followed by the closing quote, it would
            // escape that quote in the argument string.
            if (destinationPath.EndsWith(@"\")) { destinationPath = destinationPath.TrimEnd('\\'); }
            string dPath = "'" + destinationPath + "'";
            // Single quotes become double quotes, so the destination is passed to adb as one
            // quoted Windows argument.
            dPath = dPath.Replace("'", "\"");
            string args = String.Format("pull {0} {1}", sourcePath, dPath);
            string output = "";
            output = ShellExecute("adb.exe", args);
            Debug.Print(output);

            //Wenn der Parameter "delete" gesetzt ist, die Datei, oder mehrere Dateien auf dem Terminal löschen.
            if (delete)
            {

                ProcessStartInfo startInfo;
                // The last path segment decides the mode: with a dot it is treated as one file,
                // without one as a folder whose contents are removed by the trailing "*".
                string source = sourcePath.Substring(sourcePath.LastIndexOf("/"));
                bool isFile = source.Contains(".");
                // Single quotes inside the path are closed, escaped and reopened so the device
                // shell sees the path as one literal word.
                string quotedPath = "'" + sourcePath.Replace("'", "'\\''") + "'";
                if (isFile)
                {
                    startInfo = new ProcessStartInfo("adb.exe", "shell rm -f " + quotedPath);
                }
                else
                {
                    startInfo = new ProcessStartInfo("adb.exe", "shell rm -f " + quotedPath + "*");
                }

                startInfo.UseShellExecute = false;
                startInfo.RedirectStandardOutput = false;
                startInfo.CreateNoWindow = true;

                // The delete runs without waiting for it to finish or checking its result; true is
                // returned either way.
                Process proc = System.Diagnostics.Process.Start(startInfo);
            }
            return true;
        }
        catch (Exception ex)
        {
            return false;
        }
    }

    /// <summary>
    /// Rückgabe eines Parameters (Geräte-ID)
    /// </summary>
    /// <param name="param"></param>
    /// <returns></returns>
    public override string GetParam(int param)
    {
        int error = 0;
        string output = "";
        switch (param)
        {
            // Only LOCAL_ID (device ID) is supported; any other value throws.
            case SerialParameters.LOCAL_ID:
                //DeviceInfo
                string args2 = "devices -l";
                string output1 = ShellExecute("adb.exe", args2);
                Debug.Print(output1);

                string[] devices = output1.Split('\n');
                // Line 0 of "adb devices -l" is a header, so the first device is on line 1 and its
                // ID runs up to the first space. With no device attached, line 1 is empty or
                // absent and this throws.
                output = devices[1].Substring(0, devices[1].IndexOf(" "));
                break;
            default:
                error = -2;
                break;
        }
        if (error != 0)
        {
            throw new Exception();
        }
        return output;
    }

    /// <summary>
    /// Download aller vorhandenen Daten aus dem Ordner "upload" des Terminals.
    /// </summary>
    /// <returns></returns>
    public override bool ReadAll()
    {
        // The table is cleared on every read; rows from earlier calls never remain.
        pInhaltAll.Clear();
        string output;

        string loadFolder = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\ixsaNia\\IDC\\tmp\\android\\";

        //Löschen der alten Ordnerdaten und anlegen neuer Verzeichnisse
        if (Directory.Exists(loadFolder))
        {
            DirectoryInfo di = new DirectoryInfo(loadFolder);
            foreach (DirectoryInfo subDir in di.GetDirectories())
            {
                subDir.Delete(true);
            }
            string[] fileNames = System.IO.Directory.GetFiles(loadFolder, "*.*");
            foreach (var fileName in fileNames)
            {
                File.Delete(fileName);
            }
        }
        else
        {
            Directory.CreateDirectory(loadFolder);
        }
        //Befehle definieren
        string args = String.Format("pull \"{0}\" \"{1}\"", "storage/emulated/0/Android/data/com.ixsania.pdacandroid/files/upload", loadFolder.TrimEnd('\\'));
        string args2 = String.Format("pull \"{0}\" \"{1}\"", "storage/emulated/0/pdac/upload", loadFolder.TrimEnd('\\'));
        // Each pull has its own try block so that a missing folder on one path does not stop the
        // other; only the second output is printed.
        try
        {
            output = ShellExecute("adb.exe", args);
        }
        catch (Exception ex)
        {
            output = ex.Message;
        }
        try
        {
            output = ShellExecute("adb.exe", args2);
        }
        catch (Exception ex)
        {
            output = ex.Message;
        }
        Debug.Print(output);
        //String lesen
        string[] csv_files = Directory.GetFiles(loadFolder + "upload" + "\\", "*.csv");
        foreach (string file in csv_files)
        {
            StreamReader oReader = new StreamReader(file);


            output = "";
            while (output != null)
            {

                output = oReader.ReadLine();
                if (output != null)
                {
                    DataRow newRow = inhaltAll.NewRow();
                    // The date must be prefixed before splitting, so that every row has a
                    // timestamp in parts[0]; e.g. "4711;A" becomes "01.01.2000 00:00:00;4711;A",
                    // giving three parts.
                    output = CheckDateTimeFormat(output);
                    string[] parts = output.Split(';');
                    int count = parts.Length;
                    // newRow[0] holds the whole line after CheckDateTimeFormat, so column
                    // "scan.barcode" gets the full raw text; parts then fill from column 1 on, the
                    // first part (the date) going into "scan.timestamp". A line with more than 30
                    // parts overflows the 31 columns and throws.
                    newRow[0] = output;
                    for (int i = 0; i < count; i++)
                    {
                        newRow[i + 1] = parts[i];
                    }
                    inhaltAll.Rows.Add(newRow);

                }
            }

            oReader.Close();
        }
        return true;
    }
    /// <summary>
    /// Aufbereiten der Textzeile. Ist am Zeilenanfang kein gültiges Datum, wird 01.01.2000 00:00:00 vorangestellt.
    /// </summary>
    /// <param name="sValue"></param>
    /// <returns></returns>
    private string CheckDateTimeFormat(string sValue)
    {

        var parts = sValue.Split(';');
        DateTime datum = new DateTime();
        try
        {
            // TryParse uses the current culture, so whether a leading field counts as a date
            // depends on the machine's regional settings; the prefixed default is in
            // day.month.year form.
            if (!DateTime.TryParse(parts[0], out datum))
            {
                sValue = "01.01.2000 00:00:00;" + sValue;
            }
        }
        catch (Exception ex)
        {
            sValue = "01.01.2000 00:00:00;" + sValue;
        }
        return sValue;
    }

    /// <summary>
    /// Senden von Daten an das Terminal (bei Android normaler-
    /// weise derr Ordner "upload")
    /// </summary>
    /// <param name="sourcePath"></param>
    /// <param name="destinationPath"></param>
    /// <param name="delete"></param>
    /// <returns></returns>
    public override bool SendFile(string sourcePath, string destinationPath, bool delete)
    {
        string output = "";
        //Trennen vom Dateinamen
        string file = sourcePath.Substring(sourcePath.LastIndexOf('\\') + 1);
        //Trennen vom Pfad
        string source = sourcePath.Substring(0, sourcePath.LastIndexOf('\\') + 1);

        // The file part may hold wildcards, so several local files can be pushed to the same
        // destination.
        string[] csv_files = Directory.GetFiles(source, file);
        foreach (string csv in csv_files)
        {
            // The prefix is added only on the first pass, since the modified destinationPath then
            // starts with the root.
            if (!destinationPath.StartsWith("storage/emulated/0"))
            {
                destinationPath = "storage/emulated/0" + destinationPath;
            }
            destinationPath = destinationPath.Replace(@"\", "/");
            String args = String.Format("push \"{0}\" {1}", csv, destinationPath);


            output = ShellExecute("adb.exe", args);
            Debug.Print(output);
        }
        if (delete)
        {
            // The delete removes every local file that matched the pattern and was pushed.
            foreach (string csv in csv_files)
            {
                File.Delete(csv);
            }
        }

        return true;
    }

    #endregion

    #region private helpers

    /// <summary>
    /// ShellExecute mit Rückgabe dessen, was ausgegeben wird
    /// </summary>
    /// <param name="exeFileName"></param>
    /// <param name="args"></param>
    /// <returns></returns>
    private string ShellExecute(string exeFileName, string args)
    {
        var process = new Process();
        var outputStringBuilder = new StringBuilder();

        try
        {
            process.StartInfo.FileName = exeFileName;
            process.StartInfo.Arguments = args;
            process.StartInfo.RedirectStandardError = true;
            process.StartInfo.RedirectStandardOutput = true;
            process.StartInfo.WindowStyle = ProcessWindowStyle.Hidden;
            process.StartInfo.CreateNoWindow = true;
            process.StartInfo.UseShellExecute = false;
            process.EnableRaisingEvents = false;
            process.OutputDataReceived += (sender, eventArgs) => { if (eventArgs.Data != null) outputStringBuilder.AppendLine(eventArgs.Data); };
            process.ErrorDataReceived += (sender, eventArgs) => { if (eventArgs.Data != null) outputStringBuilder.AppendLine(eventArgs.Data); };
            // Output and error are read asynchronously into one builder so that a full pipe cannot
            // block the child while WaitForExit waits.
            process.Start();
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();

            // Waits at most 300000 ms (five minutes); a process still running then is killed and
            // reported as an error.
            var exited = process.WaitForExit(300000);

            if (!exited)
            {
                process.Kill();
                throw new Exception("ERROR: Process took too long to finish");
            }
            // The timed wait returns before the asynchronous output has been read to its end.
            process.WaitForExit();

            // A non-zero exit code becomes an exception carrying the collected output; callers in
            // this class catch it or let it propagate.
            if (process.ExitCode != 0)
            {
                throw new Exception("Process exited with non-zero exit code of: " + process.ExitCode +
                                    Environment.NewLine + "Output from process: " + outputStringBuilder.ToString());
            }
            return outputStringBuilder.ToString();
        }
        finally
        {
            process.Close();
        }
    }

    #endregion
}
