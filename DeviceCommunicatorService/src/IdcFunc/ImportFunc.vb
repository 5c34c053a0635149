' Imports one delimited text file into the shared scan table and hands the result to
' SendFunc.DoSend. DoImport drives the sequence. ReceiveFromImportFile parses the file and maps
' each data line onto the profile's field list, in a string array indexed by field and then row.
' FormatFields then cuts values out of each cell, optionally runs field checks, and optionally
' merges rows that share a group key. It formats the values and loads them into idc.act_dtScans.
' The steps pass results through the shared profile and idc state, so the call order in DoImport
' matters; the outcome decides whether the file moves to import_backup or import_error.
Imports System.Data.SqlClient
Imports System.IO
Imports DeviceCommunicator_Service.Declariations
Imports BRIVIREL

Namespace IdcFunc
    ''' <summary>
    ''' Every member is Shared, and results travel through idc.act_arrScanRows and idc.act_dtScans,
    ''' so only one import can run at a time.
    ''' </summary>
    Public Class ImportFunc
        Private Shared logmanager As Logging.IWRLogManager = Logging.IWRLogManager.getInstance()
        Private Shared logger As Logging.ILogAbstract = logmanager.getLogger(GetType(ImportFunc))
        Private Shared errorLogger As Logging.ILogAbstract = logmanager.getErrorLogger(GetType(ImportFunc))
        Private Shared Helper As New cHelper

        ''' <summary>
        ''' Runs one file through read, transform and send; every failure is caught here and
        ''' reported through the error log, the event log and status\serviceStatus.ini instead of
        ''' being rethrown.
        ''' </summary>
        Public Shared Sub DoImport(_file As String)
            ' The upper bound of -1 on the row dimension starts the array with no rows; the field
            ' dimension is fixed here because ReDim Preserve in ReceiveFromImportFile can only
            ' grow the last dimension.
            Dim _arrScans(profile.FieldCount - 1, -1) As String

            Try
                ' Only the rows are cleared, so a table and columns built by an earlier import are
                ' reused, and ReplaceVariable in ReceiveFromImportFile sees an empty table.
                If idc.act_dtScans IsNot Nothing Then idc.act_dtScans.Clear()
                idc.UploadStartTime = Now.ToString
                ' ReceiveFromImportFile returns True on every path that does not throw, so a read
                ' error reaches this method only as an exception.
                If ReceiveFromImportFile(_file, _arrScans) Then
                    ' A row upper bound of at least 0 means at least one data row; a file holding
                    ' only a header line ends in the branch below.
                    If _arrScans IsNot Nothing AndAlso UBound(_arrScans, 2) >= 0 Then
                        AddLookup(_arrScans)
                        FormatFields(_arrScans)
                        ' The file is moved only after the send result is known, so a failed send
                        ' leaves it in import_error for inspection instead of the backup folder.
                        If SendFunc.DoSend(idc.act_dtScans, profile) = True Then
                            HelpFunc.MoveFile(_file, profile.ImportPath & "\import_backup\")
                            BRIVIREL.IWR_WIN.IO.INIWrite(profile.ImportPath & "\status\serviceStatus.ini", "Import", "Success", Format(Now, "dd.MM.yyyy HH:mm:ss ") & _file & " imported.")
                        Else
                            HelpFunc.MoveFile(_file, profile.ImportPath & "\import_error\")
                            BRIVIREL.IWR_WIN.IO.INIWrite(profile.ImportPath & "\status\serviceStatus.ini", "Import", "Error", Format(Now, "dd.MM.yyyy HH:mm:ss ") & _file & ". Error sending data, moved to import_error.")
                        End If
                    Else
                        ' An empty file still counts as handled and goes to the backup folder,
                        ' with only an informational event-log entry.
                        HelpFunc.MoveFile(_file, profile.ImportPath & "\import_backup\")
                        Helper.WriteToEventLog("No data in file " & _file, Proj.App, EventLogEntryType.Information, Proj.DbUser)
                    End If
                End If
            Catch ex As Exception
                ' The inner exception's message is appended after a slash so the event log and
                ' status file show both causes on one line.
                Dim sMeldung As String = ex.Message

                If ex.InnerException IsNot Nothing Then
                    sMeldung &= ("/" & ex.InnerException.Message)
                End If

                errorLogger.Error(Proj.DebugMethod & Proj.DebugPoint, ex)
                Helper.WriteToEventLog(sMeldung, Proj.App, EventLogEntryType.Error, "Application")

                IWR_WIN.IO.INIWrite(profile.ImportPath & "\status\serviceStatus.ini", "Import", "Error", Format(Now, "dd.MM.yyyy HH:mm:ss ") & _file & ". Error " & sMeldung)
                ' Sets a flag that lives outside this class so the caller can tell that this file
                ' failed.
                hasFileError = True
            End Try
        End Sub
        Private Shared Sub AddLookup(ByRef sArr(,) As String)
            If profile.lkEnabled = True Then
                If sArr IsNot Nothing Then
                    Dim _countRows As Integer = UBound(sArr, 2)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Transforms the raw array in place and leaves the final rows both in idc.act_arrScanRows
        ''' and as rows of idc.act_dtScans.
        ''' </summary>
        Private Shared Sub FormatFields(ByRef sArr(,) As String)
            Dim _actCol As Integer
            Dim _actRow As Integer
            Dim _actColContent As String
            Dim _actNewRow As Integer
            Dim _bGroup As Boolean

            ' Reset to an empty array so rows from a previous file are never grouped with the
            ' current one.
            idc.act_arrScanRows = New String(-1, -1) {}

            If sArr IsNot Nothing Then
                If UBound(sArr, 2) >= 0 Then
                    Dim _bCheck As Boolean = True
                    Dim _CheckMeldung As String = ""
                    ' Extraction runs over every cell first, so the checks below and the group
                    ' keys work on the extracted values.
                    For _actRow = 0 To UBound(sArr, 2) '## Für jede Zeile ...
                        For _actCol = 0 To UBound(sArr, 1) '## für jede Spalte .....
                            sArr(_actCol, _actRow) = ExtractField(sArr(_actCol, _actRow), _actCol, _actRow)
                        Next
                    Next
                    ' Cells are checked left to right within a row, and SetCheckFieldOk may write
                    ' a status value into another column of the same row. A column to the right is
                    ' therefore checked with that written value.
                    If profile.bCheck Then
                        For _actRow = 0 To UBound(sArr, 2) '## Für jede Zeile ...
                            For _actCol = 0 To UBound(sArr, 1) '## FÜR jede Spalte .....
                                Dim isOk = HelpFunc.CheckField(sArr(_actCol, _actRow), _actCol, _actRow, _CheckMeldung)
                                If Not isOk Then
                                    _bCheck = False
                                    SetCheckFieldOk(isOk, _actCol, _actRow, sArr)
                                Else
                                    SetCheckFieldOk(isOk, _actCol, _actRow, sArr)
                                End If
                            Next
                        Next
                    End If
                    If Not profile.bGroup Then
                        ' Without grouping, the same array object is used, so the formatting pass
                        ' below also changes the cells of sArr.
                        idc.act_arrScanRows = sArr
                    Else

                        ' The group key of a row is its group-flagged columns joined in column
                        ' order. For example, rows ("A","X","2") and ("A","X","3") with columns 0
                        ' and 1 flagged both give "AX". The second row is then folded into the
                        ' first, and SumFields combines each Summarise column.
                        For _actRow = 0 To UBound(sArr, 2) '## Für jede Zeile ...
                            _bGroup = True
                            Dim _groupValueNewRow As String = ""
                            For _actCol = 0 To UBound(sArr, 1) '## FÜR jede Spalte .....
                                If Val(HelpFunc.GetFieldProperty(profile.FieldPropertyString, _actCol, FeldProperty.Group)) <> 0 Then
                                    _actColContent = sArr(_actCol, _actRow)
                                    _groupValueNewRow = _groupValueNewRow & _actColContent
                                End If
                            Next

                            ' The key of each kept row is rebuilt on every comparison, and the
                            ' first match ends the search.
                            If idc.act_arrScanRows IsNot Nothing Then
                                Dim _countExistingRows As Integer = UBound(idc.act_arrScanRows, 2)
                                For existingRow As Integer = 0 To _countExistingRows
                                    Dim _groupValueActRow As String = ""
                                    For _actColumn As Integer = 0 To UBound(sArr, 1)
                                        If Val(HelpFunc.GetFieldProperty(profile.FieldPropertyString, _actColumn, FeldProperty.Group)) <> 0 Then
                                            _actColContent = idc.act_arrScanRows(_actColumn, existingRow)
                                            _groupValueActRow = _groupValueActRow & _actColContent
                                        End If
                                    Next
                                    If _groupValueNewRow = _groupValueActRow Then
                                        _bGroup = False
                                        For _actColumn As Integer = 0 To UBound(sArr, 1)
                                            If Val(HelpFunc.GetFieldProperty(profile.FieldPropertyString, _actColumn, FeldProperty.Summarise)) <> 0 Then
                                                _actColContent = idc.act_arrScanRows(_actColumn, existingRow)
                                                idc.act_arrScanRows(_actColumn, existingRow) = HelpFunc.SumFields(_actColContent, sArr(_actColumn, _actRow))
                                            End If
                                        Next
                                        Exit For
                                    End If
                                Next
                            End If

                            ' No kept row had the same key, so the row is appended; _actNewRow
                            ' counts kept rows and gives the index of the next one.
                            If _bGroup Then
                                ReDim Preserve idc.act_arrScanRows(profile.FieldCount - 1, _actNewRow)
                                For _actColumn As Integer = 0 To UBound(sArr, 1)
                                    idc.act_arrScanRows(_actColumn, _actNewRow) = sArr(_actColumn, _actRow)
                                Next
                                _actNewRow = _actNewRow + 1
                            End If
                        Next
                    End If
                    ' The table is built only on the first import, with one string column per
                    ' profile field named by its Header property.
                    If idc.act_dtScans Is Nothing Then
                        idc.act_dtScans = New DataTable("Scans")
                        For _actCol = 0 To profile.FieldCount - 1
                            idc.act_dtScans.Columns.Add(HelpFunc.GetFieldProperty(profile.FieldPropertyString, _actCol, FeldProperty.Header), GetType(String))
                        Next
                    End If
                    For _actRow = 0 To UBound(idc.act_arrScanRows, 2) '## Für jede Zeile ...
                        Dim _newRow As DataRow = idc.act_dtScans.NewRow
                        For _actCol = 0 To UBound(idc.act_arrScanRows, 1) '## FÜR jede Spalte .....
                            ' The formatted value is written back into the array as well, so
                            ' idc.act_arrScanRows and idc.act_dtScans hold the same text.
                            idc.act_arrScanRows(_actCol, _actRow) = HelpFunc.GetValueFormated(_actCol, idc.act_arrScanRows(_actCol, _actRow))
                            _newRow(_actCol) = idc.act_arrScanRows(_actCol, _actRow)
                        Next
                        idc.act_dtScans.Rows.Add(_newRow)
                    Next
                    ' -1 means no sort column; SortDataTable's result replaces the shared table
                    ' reference.
                    If profile.iOrderColumn <> -1 Then
                        idc.act_dtScans = HelpFunc.SortDataTable(idc.act_dtScans, profile.iOrderColumn)
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Fills sArr with one row per data line of the file and one column per profile field. The
        ''' values come from the field's Variable expressions, not from the file's columns directly.
        ''' </summary>
        Public Shared Function ReceiveFromImportFile(ByVal sFile As String, ByRef sArr(,) As String) As Boolean
            Dim hasHead As Boolean = True
            Dim hasOldHead As Boolean = True
            ' DebugMethod and DebugPoint are the prefix that the error logging here and in
            ' DoImport writes.
            Proj.DebugMethod = "ReceiveFromImportFile"

            Dim dtImport As New DataTable("Scans")

            Proj.DebugPoint = "Import " & sFile
            ' Decides only whether the first file line is skipped below; the first line always
            ' supplies the column names of dtImport.
            hasHead = GetIsImportFileWithHeader(profile.ImportFields)
            Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(sFile)
                Dim currentRow As String()
                MyReader.TextFieldType = FileIO.FieldType.Delimited
                MyReader.Delimiters = New String() {profile.ImportTrenner}
                MyReader.TrimWhiteSpace = True
                ' loop through all fields in the file. 
                ' if any lines are corrupt, report an error and continue parsing. 
                While Not MyReader.EndOfData
                    Try
                        currentRow = MyReader.ReadFields()
                        ' The first parsed line names the columns and is also added as a data row.
                        ' A repeated value in it makes Columns.Add throw, which ends up in
                        ' DoImport's handler.
                        If hasOldHead Then
                            For Each col In currentRow
                                dtImport.Columns.Add(col, GetType(String))
                            Next
                            hasOldHead = False
                        End If
                        ' Values are stored by position, so the first line fixes how many values a
                        ' line can hold.
                        Dim newRow As DataRow = dtImport.NewRow
                        Dim _impCol As Integer = 0
                        For Each col In currentRow
                            newRow(_impCol) = col
                            _impCol = _impCol + 1
                        Next
                        dtImport.Rows.Add(newRow)
                    Catch ex As Microsoft.VisualBasic.FileIO.MalformedLineException
                        ' A malformed line is logged and skipped, and parsing continues with the
                        ' next line.
                        Dim sMeldung As String = ex.Message

                        If ex.InnerException IsNot Nothing Then
                            sMeldung &= ("/" & ex.InnerException.Message)
                        End If

                        errorLogger.Error(Proj.DebugMethod & Proj.DebugPoint, ex)
                        Helper.WriteToEventLog(sMeldung, Proj.App, EventLogEntryType.Error, "Application")
                    End Try
                End While
            End Using
            Dim _countRows As Integer = dtImport.Rows.Count
            Dim _actRow As Integer = -1
            For row = 0 To _countRows - 1
                ' With a header, file row 0 is skipped. For example, three file lines give sArr
                ' rows 0 and 1 from file rows 1 and 2.
                If row = 0 And hasHead Then Continue For
                _actRow = _actRow + 1
                ' Grows only the row dimension by one, keeping earlier rows; the field dimension
                ' must already be FieldCount - 1, as DoImport creates it.
                ReDim Preserve sArr(profile.FieldCount - 1, _actRow)
                For _actcol = 0 To profile.FieldCount - 1
                    Dim valueExpression As String = HelpFunc.GetFieldProperty(profile.FieldPropertyString, _actcol, FeldProperty.Variable)
                    Dim newValue As String
                    ' Expressions containing "[import." are resolved against the current row of
                    ' dtImport; any other expression is used as literal text.
                    If valueExpression.IndexOf("[import.") <> -1 Then
                        newValue = HelpFunc.GetDateiImportVariable(valueExpression, dtImport, row, _actcol)
                    Else
                        newValue = valueExpression
                    End If
                    ' Any bracket still left after that step is passed to ReplaceVariable with row
                    ' -1, using the shared scan table.
                    If newValue.IndexOf("[") <> -1 Then
                        newValue = HelpFunc.ReplaceVariable(idc.act_dtScans, newValue, -1)
                    End If
                    sArr(_actcol, _actRow) = newValue
                Next
            Next
            Return True
        End Function
        ''' <summary>
        ''' Returns True when at least one comma-separated entry has a Val of 0, for example
        ''' "1,2,x". An all-numeric list such as "1,2,3" with no zero gives False.
        ''' </summary>
        Public Shared Function GetIsImportFileWithHeader(ByVal importFields As String) As Boolean
            Dim oldImportFields() As String = importFields.Split(","c)
            Dim hasOldHead As Boolean = False
            For i = 0 To oldImportFields.Length - 1
                If Val(oldImportFields(i)) = 0 Then
                    hasOldHead = True
                End If
            Next
            Return hasOldHead
        End Function
        ''' <summary>
        ''' Property 2 selects how a value is cut out of the raw cell; any mode other than -1, -2 or
        ''' -3 returns the value unchanged.
        ''' </summary>
        Private Shared Function ExtractField(ByVal sValue As String, ByVal actCol As Integer, ByVal actRow As Integer) As String
            Dim value As String = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, 2)

            Select Case value
                Case "-1"
                    Dim _length As Integer = CInt(Val(HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.SubStringLen)))
                    Dim _start As Integer = CInt(Val(HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.SubStringStartPos)))
                    ' A length of 0 means everything from the start position to the end.
                    If _length = 0 Then
                        _length = sValue.Length
                    End If
                    ' The start position is 1-based. For "ABCDEFG" with start 3 and length 4, the
                    ' end (6) fits, giving "CDEF". With length 10 the end (12) does not fit, so
                    ' the rest "CDEFG" is taken; a start past the end gives an empty string.
                    If sValue.Length < (_start + _length - 1) Then
                        If sValue.Length >= _start Then
                            sValue = sValue.Substring(_start - 1)
                        Else
                            sValue = String.Empty
                        End If
                    Else
                        sValue = sValue.Substring(_start - 1, _length)
                    End If
                ' Takes the text between the start marker (property 3) and end marker (property 4)
                ' with WertAusString.
                Case "-2"
                    Dim trenn1 As String = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, 3)
                    Dim trenn2 As String = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, 4)
                    ' Without an end marker, "<ENDE>" is appended and used as the end marker, so
                    ' the value runs to the end of the cell.
                    If trenn2 = String.Empty Then
                        trenn2 = "<ENDE>"
                        sValue = sValue & "<ENDE>"
                    End If
                    sValue = BRIVIREL.IWR_WIN.Text.WertAusString(sValue, trenn1, trenn2)
                ' Splits on the first character of property 4 and takes the element numbered by
                ' property 3, counted from 1; a number past the last element throws.
                Case "-3"
                    Dim _actElement As Integer = CInt(Val(HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, 3)) - 1)
                    Dim _Trenner As String = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, 4)
                    sValue = sValue.Split(CChar(_Trenner))(_actElement)
            End Select
            Return sValue
        End Function

        ''' <summary>
        ''' Returns the full path of the first entry Directory.GetFiles gives for the pattern, or an
        ''' empty string when nothing matches.
        ''' </summary>
        Public Shared Function CheckImportFile(ByVal sPath As String, ByVal sFile As String) As String
            Dim _files() As String = Directory.GetFiles(sPath, sFile)
            If _files.Length > 0 Then
                Return _files(0)
            Else
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Writes a configured status value into another column of the same row, depending on
        ''' whether the check of actCol passed.
        ''' </summary>
        Private Shared Sub SetCheckFieldOk(ByVal isOk As Boolean, ByVal actCol As Integer, ByVal actRow As Integer, ByRef arr(,) As String)
            If isOk Then
                ' The target column is named in the form [col.Header], and the text between
                ' "[col." and "]" is compared with each field's Header. Every column with that
                ' header in the current row receives the value.
                If CBool(HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckOkCol)) Then
                    Dim compCol = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckOkColName)
                    compCol = BRIVIREL.IWR_WIN.Text.WertAusString(compCol, "[col.", "]")
                    For i = 0 To arr.GetUpperBound(0)
                        Dim compName = HelpFunc.GetFieldProperty(profile.FieldPropertyString, i, FeldProperty.Header)
                        If compCol = compName Then
                            arr(i, actRow) = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckOkColValue)
                        End If
                    Next
                End If
            Else
                If CBool(HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckNotOkCol)) Then
                    Dim compCol = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckNotOkColName)
                    compCol = BRIVIREL.IWR_WIN.Text.WertAusString(compCol, "[col.", "]")
                    For i = 0 To arr.GetUpperBound(0)
                        Dim compName = HelpFunc.GetFieldProperty(profile.FieldPropertyString, i, FeldProperty.Header)
                        If compCol = compName Then
                            arr(i, actRow) = HelpFunc.GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckNotOkColValue)
                        End If
                    Next
                End If
            End If

        End Sub
    End Class
End Namespace
