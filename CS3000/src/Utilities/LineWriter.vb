' Writes a list of strings to an existing file, one per line, replacing its content because
' FileMode.Create truncates it. A missing file raises ArgumentException instead of being created.
Imports System.IO

Namespace Utilities
    Public Class LineWriter
        Private path As String
        Private writer As StreamWriter

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public Overridable Sub Write(ByVal list As IList(Of String))
            If Not File.Exists(path) Then
                Throw New ArgumentException(String.Format("Die Datei {0} wurde nicht gefunden!", path))
            End If

            If writer IsNot Nothing Then
                writer.Close()
            End If

            writer = New StreamWriter(New FileStream(path, FileMode.Create))
            Try
                ' Each item except the last is followed by a line break, so the file does not end
                ' with an empty line. An empty list leaves the file empty.
                If list.Count > 1 Then
                    For i As Integer = 0 To list.Count - 2
                        writer.WriteLine(list(i))
                    Next
                End If

                If list.Count > 0 Then
                    writer.Write(list(list.Count - 1))
                End If
            Finally
                If writer IsNot Nothing Then
                    writer.Close()
                End If
            End Try
        End Sub
    End Class
End Namespace
