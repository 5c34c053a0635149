Namespace Configuration
    ''' <summary>
    ''' Writes the whole configuration back to Config.ini, one line per parameter.
    ''' </summary>
    Public Class ConfigWriter
        Private writer As Utilities.LineWriter

        Public Property Configuration As IEnumerable(Of Parameter)

        Public Sub New(ByVal writer As Utilities.LineWriter)
            Me.writer = writer
        End Sub

        Public Sub WriteConfig()
            Dim lines As New List(Of String)
            For Each p As Parameter In Configuration
                lines.Add(p.ToString())
            Next
            writer.Write(lines)
        End Sub
    End Class
End Namespace
