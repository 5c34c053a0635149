Imports System.Drawing.Printing

''' <summary>Event log and printer look-up for the import and send functions.</summary>
Public Class cHelper
    ''' <summary>Writes an entry under the source AppName (created in LogName, "Application" when empty); False if that fails.</summary>
    Public Function WriteToEventLog(ByVal Entry As String, ByVal AppName As String, ByVal EventType As EventLogEntryType, ByVal LogName As String) As Boolean
        Try
            If Not EventLog.SourceExists(AppName) Then EventLog.CreateEventSource(AppName, If(String.IsNullOrEmpty(LogName), "Application", LogName))
            EventLog.WriteEntry(AppName, Entry, EventType)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The first installed printer whose name contains sPart (any case), else sPart itself.</summary>
    Public Function GetPrinterBySubstring(ByVal sPart As String) As String
        For Each sPrinter As String In PrinterSettings.InstalledPrinters
            If sPrinter.ToLower.Contains(sPart.ToLower) Then Return sPrinter
        Next
        Return sPart
    End Function
End Class
