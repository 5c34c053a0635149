' Turns scanner export lines into rows of a DataTable holding barcode text, symbology name,
' timestamp and raw remainder. The constructor fixes which leading fields each line carries (date,
' time and code ID, always in that order), their formats and the separator, and it builds the
' four-column table. Parse pulls lines from the LineReader, splits them, and consumes the enabled
' fields one by one through ParseDate, ParseTime and ParseSymbology. The first field that fails
' its check stops that line, and CombineTokens rejoins the tokens from there into the raw column.
' Every Parse call clears and returns the same table instance.
Imports System.Text.RegularExpressions
Imports System.Text

Namespace Data
    Public Class BarcodeParser
        ''' <summary>
        ''' Flags for which leading fields a line is expected to carry. They are set once in the
        ''' constructor and read on every line.
        ''' </summary>
        Private code As Boolean
        Private time As Boolean
        Private [date] As Boolean
        Private separator As Char
        Private timeformat As String
        Private dateformat As String

        Private bc As DataTable
        Private reader As Utilities.LineReader

        'Wenn die Datumselemente für Zeit und/oder Datum auftreten, sind sie auf jeden Fall 2-stellig!
        Private datestamp As New Regex("^\d{2}/\d{2}/\d{2}(\d{2})?$")
        ''' <summary>
        ''' The am/pm suffix is optional here, and ParseTime decides whether the chosen format
        ''' requires it.
        ''' </summary>
        Private timestamp As New Regex("^\d{2}:\d{2}:\d{2}(am|pm)?$")
        ''' <summary>
        ''' \w also matches letters, so IDs such as 0C or 4A pass and are resolved by
        ''' ParseSymbology.
        ''' </summary>
        Private codeidRegex As New Regex("^\w{2}$")

        Public Sub New(ByVal codeId As Boolean, ByVal timestamp As Boolean, ByVal timeformat As String, ByVal datestamp As Boolean, ByVal dateformat As String, ByVal separator As Char, ByVal reader As Utilities.LineReader)
            Me.reader = reader
            Me.code = codeId
            Me.time = timestamp
            Me.date = datestamp
            Me.separator = separator
            Me.timeformat = timeformat
            Me.dateformat = dateformat

            bc = New DataTable
            bc.Columns.Add("scan.barcode", GetType(String))
            bc.Columns.Add("scan.codetype", GetType(String))
            bc.Columns.Add("scan.timestamp", GetType(DateTime))
            bc.Columns.Add("scan.raw", GetType(String))
            ' Rows whose line gives no usable date or time leave this column as DBNull.
            bc.Columns(2).AllowDBNull = True
        End Sub

        Public Function Parse() As DataTable
            ' The table is reused across calls, so rows from the previous call are removed first.
            bc.Clear()

            Dim st As String
            Dim ctoken As String
            Dim stoken() As String
            Dim index As Integer
            ' Starts at -1 so the first increment points at the row added for the first line,
            ' because exactly one row is added per line.
            Dim rowIndex As Integer = -1

            Dim stamp As Nullable(Of DateTime)
            Dim timeOfDay As Nullable(Of TimeSpan)
            For Each entry As String In reader.Read
                ' Fields are positional: index walks the tokens in the fixed order date, time,
                ' code, and whatever is left is the barcode.
                stoken = entry.Split(separator)
                index = 0
                rowIndex += 1

                'Leere Zeile in das Data Table einfügen (ist als Richtwert noch niemand bekannt).
                bc.Rows.Add(bc.NewRow)

                ' A line that fails the date check keeps only its raw text and gets no timestamp.
                If [date] Then
                    'WICHTIG! Wennn etwas aufgenommen wird, das nicht den Spezifikationen entspricht, das ganze unverändert einfügen und kein Validierungsfehler auslösen!!!
                    If datestamp.Match(stoken(index)).Success Then
                        Try
                            ' The DateTime constructor throws ArgumentOutOfRangeException when a
                            ' month or day is out of range, for example month 13 when the fields
                            ' do not fit the configured order.
                            stamp = ParseDate(stoken(index), dateformat)
                        Catch ex As ArgumentOutOfRangeException
                            bc.Rows(rowIndex)(3) = CombineTokens(stoken, index)
                            Continue For
                        End Try
                    Else
                        bc.Rows(rowIndex)(3) = CombineTokens(stoken, index)
                        Continue For
                    End If
                    index += 1
                End If

                If time Then
                    ' The length check covers lines that end after the date field. Such a line
                    ' takes the Else branch, keeps the date as its timestamp and gets an empty raw
                    ' text.
                    If index < stoken.Length AndAlso timestamp.Match(stoken(index)).Success Then
                        Try
                            timeOfDay = ParseTime(stoken(index), timeformat)
                        Catch ex As Exception When TypeOf ex Is ArgumentException OrElse TypeOf ex Is FormatException
                            ' When the time field fails, the date alone is kept as the timestamp.
                            If [date] Then
                                bc.Rows(rowIndex)(2) = stamp
                            End If

                            bc.Rows(rowIndex)(3) = CombineTokens(stoken, index)
                            Continue For
                        End Try

                        If Not [date] Then
                            ' Without a date, the TimeSpan ticks are used as absolute ticks, so
                            ' the time lands on the first day of the DateTime range.
                            stamp = IIf(timeOfDay.HasValue, New DateTime(timeOfDay.Value.Ticks), Nothing)
                        Else
                            ' With a date, the time of day is added to midnight of the parsed
                            ' date.
                            stamp = IIf(timeOfDay.HasValue, stamp.Value.Add(timeOfDay.Value), stamp)
                        End If
                    Else
                        If [date] Then
                            bc.Rows(rowIndex)(2) = stamp
                        End If

                        bc.Rows(rowIndex)(3) = CombineTokens(stoken, index)
                        Continue For
                    End If
                    index += 1
                End If

                If code Then
                    ' Only the two-character shape of the ID is checked, so an unlisted ID still
                    ' passes and is named Unknown.
                    If index < stoken.Length AndAlso codeidRegex.Match(stoken(index)).Success Then
                        st = ParseSymbology(stoken(index))
                    Else
                        ' When the code ID fails, any timestamp built from date or time so far is
                        ' kept.
                        If [date] Or time Then
                            bc.Rows(rowIndex)(2) = stamp
                        End If

                        bc.Rows(rowIndex)(3) = CombineTokens(stoken, index)
                        Continue For
                    End If
                    index += 1
                End If

                ' DBNull is written when neither date nor time produced a value.
                bc.Rows(rowIndex)(2) = IIf(stamp.HasValue, stamp, DBNull.Value)
                bc.Rows(rowIndex)(1) = st

                ' All remaining tokens are joined back with the separator, so a barcode that
                ' contains the separator character stays whole.
                bc.Rows(rowIndex)(0) = CombineTokens(stoken, index)
            Next

            Return bc
        End Function

        ''' <summary>
        ''' Maps the two-character symbology ID to a display name, and any ID not listed gives
        ''' Unknown.
        ''' </summary>
        Private Function ParseSymbology(ByVal token As String) As String

            Select Case token
                Case "01"
                    Return "Code 39"
                Case "02"
                    Return "Codabar"
                Case "03"
                    Return "Code 128"
                Case "0C"
                    Return "Code 11"
                Case "72"
                    Return "Chinese25"
                Case "04"
                    Return "D25"
                Case "05"
                    Return "IATA"
                Case "06"
                    Return "I25"
                Case "07"
                    Return "Code 93"
                Case "08"
                    Return "UPCA"
                Case "48"
                    Return "UPCA+2"
                Case "88"
                    Return "UPCA+5"
                Case "09"
                    Return "UPCE"
                Case "49"
                    Return "UPCE+2"
                Case "89"
                    Return "UPCE+5"
                Case "0A"
                    Return "EAN-8"
                Case "4A"
                    Return "EAN-8+2"
                Case "8A"
                    Return "EAN-8+5"
                Case "0B"
                    Return "EAN-13"
                Case "4B"
                    Return "EAN-13+2"
                Case "8B"
                    Return "EAN-13+5"
                Case "0E"
                    Return "MSI"
                Case "0F"
                    Return "EAN-128"
                Case "10"
                    Return "UPCE1"
                Case "50"
                    Return "UPCE1+2"
                Case "90"
                    Return "UPCE1+5"
                Case "15"
                    Return "Trioptic Code 39"
                Case "16"
                    Return "Bookland"
                Case "17"
                    Return "Coupon"
                Case "23"
                    Return "RSS limited"
                Case "24"
                    Return "RSS-14"
                Case "25"
                    Return "RSS Expanded"
                Case Else
                    Return "Unknown"
            End Select
        End Function

        ''' <summary>
        ''' Builds a date from three slash-separated parts whose order is set by format. For the YY
        ''' formats the two-digit year goes into the current century: the current year minus its
        ''' last two digits, plus the parsed year.
        ''' </summary>
        Private Function ParseDate(ByVal token As String, ByVal format As String) As Nullable(Of Date)
            ' An empty token gives no value instead of an exception.
            If String.IsNullOrEmpty(token) Then Return Nothing

            Dim parts() As String = token.Split("/"c)

            If parts.Length <> 3 Then
                Throw New ArgumentException("Das Datum hat ein falsches Format!")
            End If

            Dim stamp As DateTime

            If format = "MM/DD/YY" Then
                stamp = New DateTime(DateTime.Now.Year - DateTime.Now.Year Mod 100 + Integer.Parse(parts(2)), Integer.Parse(parts(0)), Integer.Parse(parts(1)))
            ElseIf format = "DD/MM/YY" Then
                stamp = New DateTime(DateTime.Now.Year - DateTime.Now.Year Mod 100 + Integer.Parse(parts(2)), Integer.Parse(parts(1)), Integer.Parse(parts(0)))
            ElseIf format = "MM/DD/YYYY" Then
                stamp = New DateTime(Integer.Parse(parts(2)), Integer.Parse(parts(0)), Integer.Parse(parts(1)))
            ElseIf format = "DD/MM/YYYY" Then
                stamp = New DateTime(Integer.Parse(parts(2)), Integer.Parse(parts(1)), Integer.Parse(parts(0)))
            End If

            Return New Nullable(Of DateTime)(stamp)

        End Function

        ''' <summary>
        ''' Splits hh:mm:ss with an optional am/pm suffix on the third part. In 12h mode the hour is
        ''' taken mod 12 and 12 is added for pm, so 01:30:00pm gives 13:30:00 and 12:05:00am gives
        ''' 00:05:00.
        ''' </summary>
        Private Function ParseTime(ByVal token As String, ByVal format As String) As Nullable(Of TimeSpan)
            If String.IsNullOrEmpty(token) Then Return Nothing
            Dim parts() As String = token.Split(":"c)

            ' Substring(2) of the seconds part is the suffix. An empty suffix means no am/pm,
            ' which the 12h format rejects.
            If format = "12h" And parts(2).Substring(2) = String.Empty Then
                Throw New ArgumentException("Falsches Zeitformat!")
            End If
            Dim stamp As Nullable(Of TimeSpan)

            If format = "12h" Then
                Dim offset As Integer = 0
                If parts(2).Substring(2) = "pm" Then
                    offset = 12
                End If
                stamp = New TimeSpan(Integer.Parse(parts(0)) Mod 12 + offset, Integer.Parse(parts(1)), Integer.Parse(parts(2).Substring(0, 2)))
            ElseIf format = "24h" Then
                stamp = New TimeSpan(Integer.Parse(parts(0)), Integer.Parse(parts(1)), Integer.Parse(parts(2)))
            End If

            Return stamp
        End Function

        ''' <summary>
        ''' Rejoins the tokens from offset to the end with the separator. For example, tokens A, B,
        ''' C at offset 1 with a comma separator give B,C. An offset equal to the token count gives
        ''' an empty string, which Parse relies on when a line ends right after a checked field.
        ''' </summary>
        Private Function CombineTokens(ByVal tokens() As String, ByVal offset As Integer) As String
            If tokens.Length = 0 Then Return String.Empty
            If offset = tokens.Length Then Return String.Empty

            If offset < 0 Or offset >= tokens.Length Then
                Throw New ArgumentException("Das offset muss zwischen 0 und der Anzahl der tokens sein!")
            End If

            If tokens.Length = 1 Then
                Return tokens(0)
            Else
                Dim sb As New StringBuilder
                For i As Integer = offset To tokens.Length - 1
                    sb.Append(tokens(i))
                    If (i < tokens.Length - 1) Then sb.Append(separator)
                Next
                Return sb.ToString
            End If
        End Function

    End Class

End Namespace
