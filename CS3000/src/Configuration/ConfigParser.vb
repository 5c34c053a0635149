Namespace Configuration
    ''' <summary>
    ''' Reads Config.ini into parameters keyed by name; a ScanParam line "ScanParam=F0,98,01" gets the
    ''' key "F0|98" and the value "01".
    ''' </summary>
    Public Class ConfigParser
        Private reader As Utilities.LineReader

        Public Sub New(ByVal reader As Utilities.LineReader)
            Me.reader = reader
        End Sub

        Public Function Parse() As IDictionary(Of String, Parameter)
            Dim result As New Dictionary(Of String, Parameter)
            For Each line As String In reader.Read
                Dim i As Integer = line.IndexOf("="c)
                ' Lines without "=" are skipped.
                If i < 0 Then Continue For
                Dim type As String = line.Substring(0, i).Trim()
                Dim rest As String = line.Substring(i + 1)
                If type = "ScanParam" Then
                    ' The prefix keeps everything up to and including the last comma, so
                    ' "F0,98,01" gives the prefix "F0,98," and the value "01"; with no comma the
                    ' prefix is empty and the whole rest becomes the value.
                    Dim prefix As String = rest.Substring(0, rest.LastIndexOf(","c) + 1)
                    ' Storing the prefix lets Parameter.ToString rebuild the original line; a
                    ' repeated key overwrites the earlier entry.
                    result(prefix.TrimEnd(","c).Replace(","c, "|"c)) = New Parameter(type, rest.Substring(prefix.Length), prefix)
                Else
                    ' The key is the trimmed name and the value is the untrimmed rest.
                    result(type) = New Parameter(type, rest, String.Empty)
                End If
            Next
            Return result
        End Function
    End Class
End Namespace
