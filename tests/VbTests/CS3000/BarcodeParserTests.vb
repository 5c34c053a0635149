Imports System.IO
Imports CS3000.Data
Imports CS3000.Utilities
Imports Xunit

Namespace CS3000Tests
    Public Class BarcodeParserTests
        ''' <summary>
        ''' Writes each argument as one line of a new temp file and returns its path. With no
        ''' arguments the file exists but is empty, and the LineWriter test relies on that because
        ''' LineWriter needs an existing file.
        ''' </summary>
        Private Shared Function TempFile(ParamArray lines() As String) As String
            Dim path As String = IO.Path.GetTempFileName()
            File.WriteAllLines(path, lines)
            Return path
        End Function

        <Fact>
        Public Sub Parse_ReadsDateTimeCodeAndBarcode()
            ' The second line's barcode holds the separator itself. The expected count of two rows
            ' means the empty line and the last line yield no row.
            Dim path = TempFile("03/14/2024,01:05:00pm,0B,4006381333931", "03/15/2024,09:00:00am,01,AB,CD", "", "99/99/99,ignored")
            ' The format settings are "12h" times, "MM/DD/YYYY" dates and "," as the separator, in
            ' the same order as the data.
            Dim table = New BarcodeParser(True, True, "12h", True, "MM/DD/YYYY", ","c, New LineReader(path)).Parse()

            Assert.Equal(2, table.Rows.Count)
            Assert.Equal("4006381333931", table.Rows(0)("scan.barcode"))
            ' The test expects code id 0B to come back as EAN-13, and 01 as Code 39 in the second
            ' row.
            Assert.Equal("EAN-13", table.Rows(0)("scan.codetype"))
            ' "01:05:00pm" read with the 12h format gives hour 13, minute 5.
            Assert.Equal(New DateTime(2024, 3, 14, 13, 5, 0), table.Rows(0)("scan.timestamp"))
            ' Everything after the code field stays in the barcode, separators included, so
            ' "AB,CD" is not split.
            Assert.Equal("AB,CD", table.Rows(1)("scan.barcode"))
            Assert.Equal("Code 39", table.Rows(1)("scan.codetype"))
        End Sub

        <Fact>
        Public Sub Parse_KeepsRawTextFromTheFirstFieldThatFails()
            Dim path = TempFile("14/03/24;bad;0B;123", "no-date;x")
            ' With "DD/MM/YY" the two-digit year 24 is read as 2024.
            Dim table = New BarcodeParser(True, True, "24h", True, "DD/MM/YY", ";"c, New LineReader(path)).Parse()

            Assert.Equal(New DateTime(2024, 3, 14), table.Rows(0)("scan.timestamp"))
            ' The date parses but the time "bad" does not. So scan.raw keeps the line from the
            ' time field on, and the barcode is never read.
            Assert.Equal("bad;0B;123", table.Rows(0)("scan.raw"))
            Assert.True(IsDBNull(table.Rows(0)("scan.barcode")))
            ' This line fails at its first field, so the whole line becomes raw.
            Assert.Equal("no-date;x", table.Rows(1)("scan.raw"))
        End Sub

        <Fact>
        Public Sub Parse_KeepsLinesWithImpossibleDateOrTimeAsRaw()
            ' The first line has a day that no month of February has. The second has "pm" under
            ' the 24h format. Only the third parses.
            Dim path = TempFile("31/02/24;10:00:00;0B;123", "14/03/24;10:00:00pm;0B;456", "14/03/24;10:00:00;0B;789")
            Dim table = New BarcodeParser(True, True, "24h", True, "DD/MM/YY", ";"c, New LineReader(path)).Parse()

            ' A date that cannot exist is kept as raw, just like text that does not parse.
            Assert.Equal("31/02/24;10:00:00;0B;123", table.Rows(0)("scan.raw"))
            Assert.Equal("10:00:00pm;0B;456", table.Rows(1)("scan.raw"))
            Assert.Equal("789", table.Rows(2)("scan.barcode"))
        End Sub

        <Fact>
        Public Sub LineWriter_WritesLinesWithoutTrailingBreak_AndNeedsExistingFile()
            Dim path = TempFile()
            Call New LineWriter(path).Write(New List(Of String) From {"a", "b"})
            ' Lines are joined with Environment.NewLine and nothing follows the last one.
            Assert.Equal("a" & Environment.NewLine & "b", File.ReadAllText(path))
            ' Both the writer and the reader refuse a path whose file does not exist, and both
            ' throw ArgumentException.
            Assert.Throws(Of ArgumentException)(Sub() Call New LineWriter(path & ".missing").Write(New List(Of String)))
            Assert.Throws(Of ArgumentException)(Function() New LineReader(path & ".missing").Read())
        End Sub
    End Class
End Namespace
