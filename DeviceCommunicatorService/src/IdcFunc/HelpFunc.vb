' Shared helpers that sort, copy and serialize DataTables, read and write the '|'-separated
' per-field property strings indexed by FeldProperty, check and format a field value according to
' the global profile, and expand bracketed placeholders in text. ReplaceVariable takes values from
' the global Proj and idc structures, and for counter placeholders it calls GetCounter, which
' increments persistent counters in INI files as a side effect. CheckField and GetValueFormated
' need profile.FieldPropertyString to be filled already with one property string per column.
Imports BRIVIREL
Imports System.IO
Imports System.Text.RegularExpressions

Namespace IdcFunc
Public Class HelpFunc

    ''' <summary>
    ''' Sorts ascending on the column at index iSpalte by setting Sort on the table's DefaultView,
    ''' so that sort stays set on the caller's table view; ToTable then returns a new table in
    ''' sorted order.
    ''' </summary>
    Public Shared Function SortDataTable(ByVal dt As DataTable, ByVal iSpalte As Integer) As DataTable
        'Für die Sortierung einen View des übergebenen DT erstellen
        Dim dv As DataView = dt.DefaultView

        'Sortierung ist: ListField
        dv.Sort = dt.Columns(iSpalte).ColumnName

        'Den View in ein DT zurückführen
        'and return it
        Return dv.ToTable
    End Function

    ''' <summary>
    ''' Adds two numbers given as text. Val reads only '.' as a decimal point and stops at the first
    ''' character it cannot parse, so commas become points first: "1,5" and "2" give 1.5 + 2 = 3.5.
    ''' Text that does not start with a number counts as 0.
    ''' </summary>
    Public Shared Function SumFields(ByVal Wert1 As String, ByVal Wert2 As String) As String
        Wert1 = Wert1.Replace(",", ".")
        Wert2 = Wert2.Replace(",", ".")

        ' ToString follows the current culture, so the 3.5 above comes back as "3,5" under a
        ' German culture.
        Return (Val(Wert1) + Val(Wert2)).ToString
    End Function

    ''' <summary>
    ''' Joins, with no separator, the values of the named columns in the row: names {"A", "", "B"}
    ''' with A = "x" and B = "1" give "x1". Empty names are skipped, and a name that fails to
    ''' resolve is caught by the empty Catch and adds nothing.
    ''' </summary>
    Public Shared Function GetRowFilterValue(ByVal dtRow As DataRow, ByVal sVarArr As String()) As String
        Dim sReturn As String = ""
        Dim i2 As Integer

        For i2 = 0 To sVarArr.Length - 1
            Try
                If sVarArr(i2) <> String.Empty Then
                    sReturn &= dtRow(sVarArr(i2)).ToString
                End If
            Catch ex As Exception

            End Try
        Next

        'and return it
        Return sReturn
    End Function

    ''' <summary>
    ''' Returns a new table named "Scans" with the same column names as dt, every column typed
    ''' String, and the cells copied row by row. Columns are created while the first row is copied,
    ''' so a source with no rows gives a table with no columns, and Nothing gives an empty table.
    ''' </summary>
    Public Shared Function CopyDatatable(ByVal dt As DataTable) As DataTable
        Dim dtReturn As DataTable = New DataTable("Scans")
        Dim actCol As Integer
        Dim actRow As Integer

        'Datagrid-Struktur in DT-Struktur kopieren
        If Not (dt Is Nothing) Then
            For actRow = 0 To dt.Rows.Count - 1
                Dim drNew As DataRow = dtReturn.NewRow
                For actCol = 0 To dt.Columns.Count - 1

                    'Struktur anlegen
                    If actRow = 0 Then
                        dtReturn.Columns.Add(dt.Columns(actCol).ColumnName, GetType(String))
                    End If

                    'Inhalte
                    drNew(actCol) = dt.Rows(actRow)(actCol)
                Next

                'Update
                dtReturn.Rows.Add(drNew)
            Next
        End If

        'and return it
        Return dtReturn
    End Function

    ''' <summary>
    ''' Replaces one entry of a '|'-separated property string and rebuilds the string: "a|b|c" with
    ''' fp = 1 and "X" gives "a|X|c". fp must be below the number of entries or the assignment
    ''' throws, and a value that contains '|' adds entries and shifts every later position.
    ''' </summary>
    Public Shared Function SetFieldProperty(ByVal FieldPropertyString As String, ByVal fp As FeldProperty, ByVal value As String) As String
        Dim sReturn As String = String.Empty
        Dim FieldPropertyArr As String() = FieldPropertyString.Split("|")
        FieldPropertyArr(fp) = value

        Dim i1 As Integer

        For i1 = 0 To FieldPropertyArr.Length - 1
            sReturn &= "|" & FieldPropertyArr(i1)
        Next i1

        ' Each entry was prefixed with '|', so the first character is dropped to remove the extra
        ' leading separator.
        sReturn = sReturn.Substring(1)

        'and return it
        Return sReturn
    End Function

    ''' <summary>
    ''' Reads property iProperty of column actCol from an array that holds one '|'-separated string
    ''' per column. A column beyond the array gives an empty string, but an iProperty beyond that
    ''' column's entries throws.
    ''' </summary>
    Public Shared Function GetFieldProperty(ByVal FieldPropertyString As String(), ByVal actCol As Integer, ByVal iProperty As Integer) As String
        Dim sReturn As String

        If actCol <= FieldPropertyString.Length - 1 Then
            Dim FieldPropertyArr As String() = FieldPropertyString(actCol).Split("|")
            sReturn = FieldPropertyArr(iProperty)
        Else
            sReturn = ""
        End If

        'and return it
        Return sReturn
    End Function

    ''' <summary>
    ''' Instance form that reads one position from a single property string; an iProperty beyond its
    ''' entries throws.
    ''' </summary>
    Public Function GetFieldProperty(ByVal FieldPropertyString As String, ByVal iProperty As Integer) As String
        Dim sReturn As String

        Dim FieldPropertyArr As String() = FieldPropertyString.Split("|")
        sReturn = FieldPropertyArr(iProperty)

        'and return it
        Return sReturn
    End Function

    ''' <summary>
    ''' Checks one value against the regular expression stored for column actCol in the global
    ''' profile. retMsg starts as the configured OK text when CheckOkMsg is set and is otherwise
    ''' left as passed in. On a failed match retMsg is cleared and then set to the not-OK text only
    ''' if CheckNotOkMsg is set. The flag texts go through CBool, so they must read as a Boolean or
    ''' a number.
    ''' </summary>
    Public Shared Function CheckField(ByVal sValue As String, ByVal actCol As Integer, ByVal actRow As Integer, ByRef retMsg As String) As Boolean
        Dim blnReturn As Boolean = True
        Dim strRegEx As String = ""

        If CBool(GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckOkMsg)) Then
            retMsg = GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckOkMsgTxt)
        End If

        If CBool(GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.Check)) Then
            strRegEx = GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckRegEx)
            ' Stored patterns use '%' where '|' is meant, because '|' separates the properties, so
            ' every '%' becomes '|' before the pattern is compiled.
            strRegEx = DemaskPipe(strRegEx)

            Dim objRegEx As Regex = New Regex(strRegEx)
            ' Match succeeds on any matching substring, so a pattern needs ^ and $ to test the
            ' whole value.
            If Not objRegEx.Match(sValue).Success Then
                blnReturn = False
                retMsg = ""

                If CBool(GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckNotOkMsg)) Then
                    retMsg = GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.CheckNotOkMsgTxt)
                End If
            End If
        End If

        'and return it
        Return blnReturn
    End Function

    ''' <summary>
    ''' Turns every '%' into '|'; CheckField uses it to restore '|' in patterns stored inside
    ''' '|'-separated property strings.
    ''' </summary>
    Public Shared Function DemaskPipe(ByVal value As String) As String
        value = value.Replace("%", "|")

        'and return it
        Return value
    End Function

    ''' <summary>
    ''' Expands bracketed tokens in sValue from row iRow of dt. "[import.3]" takes the third column
    ''' (index 2), and a non-numeric name such as "[import.name]" is looked up as the lower-cased
    ''' column name. A token that cannot be resolved is written as "{name}" so the loop does not
    ''' find it again; this includes every token when dt is Nothing or iRow is past the last row.
    ''' </summary>
    Public Shared Function GetDateiImportVariable(ByVal sValue As String,
                                                  ByVal dt As DataTable,
                                                  ByVal iRow As Integer, ByVal iCol As Integer) As String
        Dim sVar As String
        Dim sListField As String
        Dim sReturn As String = String.Empty
        Dim iListField As Integer
        Dim blnValueFound As Boolean

        Do
            ' The code treats this True-form result as the whole token with its brackets, which is
            ' what gets replaced below; the loop ends when it returns an empty string.
            sVar = IWR_WIN.Text.WertAusString(sValue, "[", "]", True, "")

            If sVar <> "" Then
                blnValueFound = False

                sListField = sVar.Replace("[import.", "").ToLower
                sListField = sListField.Replace("]", "")

                ' Val gives 0 for a name that does not start with digits, which sends the lookup
                ' to the column-name branch.
                iListField = CInt(Val(sListField))

                If Not dt Is Nothing AndAlso iRow < dt.Rows.Count Then
                    If iListField > 0 And dt.Columns.Count >= iListField Then
                        sReturn = dt.Rows(iRow)(iListField - 1).ToString
                        blnValueFound = True

                    ElseIf dt.Columns.Contains(sListField) Then
                        sReturn = dt.Rows(iRow)(sListField).ToString
                        blnValueFound = True
                    End If
                End If

                If blnValueFound = False Then
                    sReturn = "{" & sListField & "}"
                End If

                ' Replace swaps every identical occurrence at once, so a repeated token is
                ' resolved in one pass.
                sValue = sValue.Replace(sVar, sReturn)
            End If
        Loop Until sVar = ""

        ' Every brace in the text becomes a bracket here, including braces that were in the input
        ' and not only the placeholders made above.
        sValue = sValue.Replace("{", "[")
        sValue = sValue.Replace("}", "]")

        'and return it
        Return sValue
    End Function

    ''' <summary>
    ''' Expands placeholders in sInhalt in a fixed order: column values of row iRow, the 1-based row
    ''' number, custom date formats, paths, dates, environment names, upload time, the five app
    ''' variables, counters and one character code. Row-based tokens are handled only when dt is set
    ''' and iRow is not negative, while the system tokens are replaced in every case.
    ''' </summary>
    Public Shared Function ReplaceVariable(ByVal dt As DataTable, ByVal sInhalt As String, ByVal iRow As Integer) As String
        Dim sVar As String

        If Not dt Is Nothing And iRow > -1 Then
            'Variable mit dt-Variablen ersetzen
            If dt.Rows.Count >= iRow + 1 Then
                For i2 As Integer = 0 To dt.Columns.Count - 1
                    ' Each "[col.<ColumnName>]" becomes that column's value in row iRow;
                    ' String.Replace compares ordinally, so the name must match exactly, including
                    ' case.
                    sInhalt = sInhalt.Replace("[col." & dt.Columns.Item(i2).ColumnName & "]", dt.Rows(iRow)(i2).ToString)
                Next
            End If

            ' Row numbers are 1-based, so iRow 0 gives "1"; this step runs even when iRow is past
            ' the last row.
            sInhalt = sInhalt.Replace("[col.row]", (iRow + 1).ToString)
        End If

        Do
            ' The False form is used as the format text between "[system.datetime(" and ")]", such
            ' as "yyyy-MM" from "[system.datetime(yyyy-MM)]", and it is applied to the current
            ' time; the True lookup below is used as the whole token to replace.
            sVar = IWR_WIN.Text.WertAusString(sInhalt, "[system.datetime(", ")]", False, "")

            If Not sVar = String.Empty Then
                Dim sDatetime As String

                Try
                    sDatetime = Format(Now, sVar)

                    sVar = IWR_WIN.Text.WertAusString(sInhalt, "[system.datetime(", ")]", True, "")

                    sInhalt = sInhalt.Replace(sVar, sDatetime)
                Catch
                    ' A format that makes Format throw stops the expansion, which leaves that
                    ' token and any later ones in the text.
                    Exit Do
                End Try
            End If
        Loop Until sVar = String.Empty

        sInhalt = sInhalt.Replace("[system.pathwindows]", Environment.ExpandEnvironmentVariables("%WinDir%"))
        sInhalt = sInhalt.Replace("[system.pathapplication]", Proj.PathProg)
        sInhalt = sInhalt.Replace("[system.pathapplication_data]", Proj.PathApp)

        ' These fixed tokens use the current time; "[system.date]" and "[system.time]" follow the
        ' current culture's long patterns.
        sInhalt = sInhalt.Replace("[system.date_yyyymmdd]", Format(Now, "yyyyMMdd"))
        sInhalt = sInhalt.Replace("[system.date_yyyymmdd_hhmmss]", Format(Now, "yyyyMMdd_HHmmss"))
        sInhalt = sInhalt.Replace("[system.date]", Format(Now, "Long Date"))
        sInhalt = sInhalt.Replace("[system.time]", Format(Now, "Long Time"))
        sInhalt = sInhalt.Replace("[system.datetime]", Now.ToString)

        sInhalt = sInhalt.Replace("[system.username]", Proj.envUserName)
        sInhalt = sInhalt.Replace("[system.machinename]", Proj.envMachineName)
        sInhalt = sInhalt.Replace("[system.userdomainname]", Proj.envUserDomainName)

        sInhalt = sInhalt.Replace("[system.uploadstarttime]", idc.UploadStartTime)

        sInhalt = sInhalt.Replace("[app.variable1]", idc.appVar1)
        sInhalt = sInhalt.Replace("[app.variable2]", idc.appVar2)
        sInhalt = sInhalt.Replace("[app.variable3]", idc.appVar3)
        sInhalt = sInhalt.Replace("[app.variable4]", idc.appVar4)
        sInhalt = sInhalt.Replace("[app.variable5]", idc.appVar5)

        'USERCOUNTER_TAGLICH
        If sInhalt.IndexOf("[system.usercounter_daily]") <> -1 Then
            ' Each counter is fetched only when its token is present, because GetCounter
            ' increments and saves the counter on every call; every occurrence of one token in the
            ' text gets the same number.
            sInhalt = sInhalt.Replace("[system.usercounter_daily]", CStr(GetCounter(Counters.UserDaily)))
        End If

        'USERCOUNTER_DAUERHAFT
        If sInhalt.IndexOf("[system.usercounter_eternally]") <> -1 Then
            sInhalt = sInhalt.Replace("[system.usercounter_eternally]", CStr(GetCounter(Counters.UserEternally)))
        End If

        'GLOBALCOUNTER_TAGLICH
        If sInhalt.IndexOf("[system.globalcounter_daily]") <> -1 Then
            sInhalt = sInhalt.Replace("[system.globalcounter_daily]", CStr(GetCounter(Counters.GlobalDaily)))
        End If

        'GLOBALCOUNTER_DAUERHAFT
        If sInhalt.IndexOf("[system.globalcounter_eternally]") <> -1 Then
            sInhalt = sInhalt.Replace("[system.globalcounter_eternally]", CStr(GetCounter(Counters.GlobalEternally)))
        End If

        Dim iWert As String
        If sInhalt.IndexOf("[system.character") <> -1 Then
            ' Only one code is expanded per call, read as a decimal character code:
            ' "[system.character(9)]" becomes a tab. A non-numeric code makes CInt throw.
            iWert = IWR_WIN.Text.WertAusString(sInhalt, "[system.character(", ")]", False, "")
            sInhalt = sInhalt.Replace("[system.character(" & iWert & ")]", CStr(ChrW(CInt(iWert))))
        End If

        'and return it
        Return sInhalt
    End Function

    ''' <summary>
    ''' Increments and saves the selected counter and returns the new value. User counters are kept
    ''' in user.ini under Proj.PathMyDoc and global ones in global.ini under Proj.PathApp, in
    ''' section COUNTER. A daily counter restarts at 1 when the stored DATE differs from today's
    ''' "dd.MM.yyyy": a stored DAILY of 4 with today's date returns 5, and with yesterday's date
    ''' returns 1. Eternal counters never reset, and a missing key counts from 0, so the first call
    ''' returns 1.
    ''' </summary>
    Private Shared Function GetCounter(ByVal Counters As Counters) As Long
        Dim strFile As String = String.Empty
        Dim lngReturn As Long = 0

        Select Case Counters
            Case Counters.UserDaily
                strFile = Proj.PathMyDoc & "\user.ini"

                If IWR_WIN.IO.INIRead(strFile, "COUNTER", "DATE", "") = Format(Now, "dd.MM.yyyy") Then
                    lngReturn = CLng(CDbl(IWR_WIN.IO.INIRead(strFile, "COUNTER", "DAILY", "0")) + 1)
                Else
                    lngReturn = 1
                End If

                IWR_WIN.IO.INIWrite(strFile, "COUNTER", "DAILY", lngReturn.ToString)
                IWR_WIN.IO.INIWrite(strFile, "COUNTER", "DATE", Format(Now, "dd.MM.yyyy"))

            Case Counters.UserEternally
                strFile = Proj.PathMyDoc & "\user.ini"

                lngReturn = CLng(CDbl(IWR_WIN.IO.INIRead(strFile, "COUNTER", "ETERNALLY", "0")) + 1)

                IWR_WIN.IO.INIWrite(strFile, "COUNTER", "ETERNALLY", lngReturn.ToString)

            Case Counters.GlobalDaily
                strFile = Proj.PathApp & "\global.ini"

                If IWR_WIN.IO.INIRead(strFile, "COUNTER", "DATE", "") = Format(Now, "dd.MM.yyyy") Then
                    lngReturn = CLng(CDbl(IWR_WIN.IO.INIRead(strFile, "COUNTER", "DAILY", "0")) + 1)
                Else
                    lngReturn = 1
                End If

                IWR_WIN.IO.INIWrite(strFile, "COUNTER", "DAILY", lngReturn.ToString)
                IWR_WIN.IO.INIWrite(strFile, "COUNTER", "DATE", Format(Now, "dd.MM.yyyy"))

            Case Counters.GlobalEternally
                strFile = Proj.PathApp & "\global.ini"

                lngReturn = CLng(CDbl(IWR_WIN.IO.INIRead(strFile, "COUNTER", "ETERNALLY", "0")) + 1)

                IWR_WIN.IO.INIWrite(strFile, "COUNTER", "ETERNALLY", lngReturn.ToString)
        End Select

        ' This rights check runs after the INI writes; when it reports False the method throws
        ' instead of returning the number.
        If Not IWR_WIN.Allg.check_Rights(strFile) Then
            Throw New Exception("No rights to write " & strFile)
        End If

        'and return it
        Return lngReturn
    End Function

    ''' <summary>
    ''' Formats a value for column actCol from the global profile's format properties; when
    ''' FormatEnabled is 0 or empty, the value comes back unchanged.
    ''' </summary>
    Public Shared Function GetValueFormated(ByVal actCol As Integer, ByVal sValue As String) As String
        If Val(GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatEnabled)) = 0 Then Return sValue

        Dim sFormatString As String
        Dim iFieldType As Integer = 0
        ' Builds the composite format from alignment, width and pattern: LeftAlign true, Fix "10"
        ' and pattern "0.00" give "{0,-10:0.00}".
        sFormatString = IIf(CBool(GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatLeftAlign)), "-", "").ToString & GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatFix)
        sFormatString = "{0," & sFormatString & ":" & GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatString) & "}"

        'Art des Feldes (Number, DateTime, String)
        If GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatString).IndexOf("#") <> -1 Then
            '1=Zahl
            iFieldType = 1
        End If

        ' The pattern decides how the value is parsed. '#' marks a number, while 'D', "dd", ':' or
        ' a leading "HHMM" mark a date or time, and these later tests override '#'. A pattern with
        ' none of them, such as "0.00", is applied to the raw string, where String.Format uses
        ' only the width.
        If GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatString).IndexOf("D") <> -1 Then
            '2=String
            iFieldType = 2
        End If

        If GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatString).IndexOf("dd") <> -1 Then
            '2=String
            iFieldType = 2
        End If

        If GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatString).IndexOf(":") <> -1 Then
            '2=String
            iFieldType = 2
        End If

        If GetFieldProperty(profile.FieldPropertyString, actCol, FeldProperty.FormatString).ToUpper.StartsWith("HHMM") Then
            '2=String
            iFieldType = 2
        End If

        Select Case iFieldType
            Case 0
                sValue = String.Format(sFormatString, sValue)

            Case 1
                Dim dblValue As Double
                ' The current culture's decimal separator, as CDbl below expects it ("," in
                ' German, "." in English).
                Dim sFormat As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

                ' Enthält der Wert Trennzeichen (evtl. tausendertrennzeichen)
                If sValue = String.Empty Then sValue = "0"
                ' When both ',' and '.' occur, the one that comes last is taken as the decimal
                ' mark and the other is dropped as a thousands separator, so "1.234,56" and
                ' "1,234.56" both become 1234 and 56. When only one of them occurs, as in "1.234",
                ' it is taken as the decimal mark.
                Dim iIndexKomma As Integer = sValue.LastIndexOf(",")
                Dim iIndexPunkt As Integer = sValue.LastIndexOf(".")

                If Not iIndexKomma = -1 And Not iIndexPunkt = -1 Then
                    If iIndexKomma > iIndexPunkt Then
                        sValue = sValue.Replace(".", "")
                    End If

                    If iIndexKomma < iIndexPunkt Then
                        sValue = sValue.Replace(",", "")
                    End If
                End If

                ' Globales Trennzeichen
                sValue = sValue.Replace(".", sFormat)
                ' Both marks are mapped to the culture's separator so that CDbl parses the decimal
                ' part correctly.
                sValue = sValue.Replace(",", sFormat)

                'Auf die passende Anzahl von Decimal-Stellen formaten
                If sFormatString.Contains("[.]") Then
                    ' A "[.]" in the pattern stands for an implied decimal point: the value is
                    ' scaled to an integer and printed with no separator.
                    Dim arrsFormatString As String() = {"", ""}

                    arrsFormatString = sFormatString.Split("[")
                    arrsFormatString(1) = arrsFormatString(1).Substring(2)

                    ' k is the number of characters after "[.]" without the closing brace, which
                    ' is the number of decimal places. Pattern "000[.]00" with width 8 splits into
                    ' "{0,8:000" and "00}", so k = 2; "12.34" then becomes 1234 and is printed
                    ' with "{0,8:00000}" as "   01234".
                    Dim k As Integer = arrsFormatString(1).Length - 1
                    Dim i As Integer = CInt(CDbl(sValue) * 10 ^ k)

                    sFormatString = arrsFormatString(0) & arrsFormatString(1)

                    sValue = String.Format(sFormatString, i)
                Else
                    sValue = String.Format(sFormatString, CDbl(sValue))
                End If

            Case 2
                ' These special patterns only match with width 0 and no left alignment. "Dec
                ' HH.mm" gives decimal hours rounded to two places, so 14:30 becomes 14.5.
                If sFormatString = "{0,0:Dec HH.mm}" Then
                    Dim dblVal As Double = CDate(sValue).Hour + Math.Round(CDate(sValue).Minute / 60, 2)
                    sValue = dblVal.ToString
                ElseIf sFormatString = "{0,0:Dec mm}" Then
                    ' "Dec mm" gives hundredths of an hour as an integer, so 14:30 becomes 1450.
                    Dim ulongVal As UInt64 = CULng((CDate(sValue).Hour + (CDate(sValue).Minute / 60)) * 100)
                    sValue = ulongVal.ToString
                ElseIf sFormatString = "{0,0:Dec ss}" Then
                    ' "Dec ss" gives ten-thousandths of an hour, so 14:30:36 becomes (14 + 0.5 +
                    ' 0.01) × 10000 = 145100.
                    Dim ulongVal As UInt64 = CULng((CDate(sValue).Hour + (CDate(sValue).Minute / 60) + (CDate(sValue).Second / 3600)) * 10000)
                    sValue = ulongVal.ToString
                Else
                    ' Any other date pattern is applied to the value parsed by CDate under the
                    ' current culture; text that is not a date makes CDate throw.
                    sValue = String.Format(sFormatString, CDate(sValue))
                End If
        End Select

        'and return it
        Return sValue
    End Function

    ''' <summary>
    ''' Moves a file into _toPath, creating the folder and first deleting a same-named file there,
    ''' because File.Move does not overwrite. The target path is built by plain concatenation, so
    ''' _toPath must end with a path separator: "C:\out\" and "C:\in\a.txt" give "C:\out\a.txt".
    ''' </summary>
    Public Shared Sub MoveFile(ByVal _file As String, ByVal _toPath As String)
        If Not Directory.Exists(_toPath) Then Directory.CreateDirectory(_toPath)
        If (File.Exists(_toPath & Path.GetFileName(_file))) Then
            File.Delete(_toPath & Path.GetFileName(_file))
        End If
        File.Move(_file, _toPath & Path.GetFileName(_file))
    End Sub

    ' Klassenspezifisch
    Public Shared Function SetDataTableToString(ByVal sDatensatz As DataTable) As String
        ' Serializes the table row by row. Every field is followed by ';', the last one included,
        ' and each row ends with a newline, so a row ("a", "b") becomes "a;b;" plus a line break.
        ' Nothing or an empty table gives an empty string, and values that contain ';' are written
        ' unchanged.
        Dim sReturn As String = ""

        '   Check
        If Not sDatensatz Is Nothing Then
            'Datensätze durchgehen
            For i1 As Integer = 0 To sDatensatz.Rows.Count - 1
                'Alle Felder (Spalten) durchgehen
                For i2 As Integer = 0 To sDatensatz.Columns.Count - 1
                    sReturn &= sDatensatz.Rows(i1)(i2).ToString & ";"
                Next

                sReturn &= Environment.NewLine
            Next
        End If

        'and return it
        Return sReturn
    End Function
End Class
End Namespace
