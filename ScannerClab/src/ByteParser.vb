''' <summary>
''' Reads the scanner's answer byte by byte: ParseByte returns True once the bytes form a whole
''' answer (ACK, NAK, OVER or NOFILE, each ended by &amp;HD) or can no longer become one
''' (Unrecognized); until then Response is Incomplete. The next byte after a whole answer starts
''' a new one.
''' </summary>
Public Class ByteParser
    Private Shared ReadOnly answers As New Dictionary(Of String, Responses) From {
        {"ACK" & vbCr, Responses.Ack}, {"NAK" & vbCr, Responses.Nak},
        {"OVER" & vbCr, Responses.Over}, {"NOFILE" & vbCr, Responses.Nofile}}
    Private buffer As String = ""
    Private done As Boolean

    Public Property Response As Responses = Responses.Incomplete

    Public Function ParseByte(ByVal b As Integer) As Boolean
        If done Then Reset()
        buffer &= ChrW(b)
        If answers.ContainsKey(buffer) Then
            Response = answers(buffer)
        ElseIf answers.Keys.Any(Function(k) k.StartsWith(buffer)) Then
            Return False
        Else
            Response = Responses.Unrecognized
        End If
        done = True
        Return True
    End Function

    Public Sub Reset()
        buffer = ""
        done = False
        Response = Responses.Incomplete
    End Sub
End Class
