' Writes a DataTable to a text file as one column=value line per cell, with a blank line after
' each row; an existing file is overwritten.
Imports System.IO

Public Class Utilities
    Public Sub New()
    End Sub

    Public Sub WriteToFile(ByVal data As DataTable, ByVal file As String)
        Dim writer As StreamWriter = New StreamWriter(file)
        For i As Integer = 0 To data.Rows.Count - 1
            For j As Integer = 0 To data.Columns.Count - 1
                ' A null cell prints as empty text through ToString.
                writer.WriteLine(data.Columns(j).ColumnName + "=" + data.Rows(i)(j).ToString())
            Next
            writer.WriteLine()
        Next

        writer.Close()
    End Sub
End Class
