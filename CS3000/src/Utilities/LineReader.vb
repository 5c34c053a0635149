' Reads a text file into a list of lines and throws ArgumentException if the file does not exist.
' Reading stops at the end of the file or at the first empty line, whichever comes first. The
' stream is closed in Finally even when reading throws.
Imports System.IO

Namespace Utilities
    Public Class LineReader
        Private path As String
        Private reader As StreamReader
        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public Overridable Function Read() As IList(Of String)
            If Not File.Exists(path) Then
                Throw New ArgumentException(String.Format("Die Datei {0} wurde nicht gefunden!", path))
            End If

            'Grund dafür, dass reader offen ist: Es wurde zuvor eine Fehlermeldung geworfen!
            If reader IsNot Nothing Then
                reader.Close()
            End If

            reader = New StreamReader(New FileStream(path, FileMode.Open))

            Try
                Dim result As New List(Of String)
                Dim line As String = reader.ReadLine
                ' An empty line ends the result, so no line after it is returned.
                While Not String.IsNullOrEmpty(line)
                    result.Add(line)
                    line = reader.ReadLine
                End While

                Return result
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                End If
            End Try
        End Function
    End Class
End Namespace
