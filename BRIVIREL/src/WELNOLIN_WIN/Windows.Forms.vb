Namespace WELNOLIN_WIN.Windows
''' <summary>Zeigt die eigenen Dialoge (frmMessageBox, frmInputBox) modal und gibt deren Antwort zurück.</summary>
Public Class Forms
    ''' <summary>Rückgabe "OK" bei Bestätigung, sonst "". Critical zeigt die Fehler-Darstellung, Tasten außer OK den Abbrechen-Link.</summary>
    Public Shared Function Message_Box(ByVal sPrompt As String, ByVal Style As MsgBoxStyle, ByVal sTitle As String, ByVal sSubTitel As String, _
                                       ByVal sDetails As String, ByVal withTimer As Boolean) As String
        Using f As New frmMessageBox(sTitle, sSubTitel, sPrompt, sDetails, (Style And &H70) = MsgBoxStyle.Critical, False, _
                                     (Style And &H7) <> MsgBoxStyle.OkOnly, withTimer)
            f.ShowDialog()
            Return f.pRetText
        End Using
    End Function

    ''' <summary>Rückgabe der Eingabe, "" bei Abbruch. isError: die Eingabe kennt keine Fehler-Darstellung, wird nicht ausgewertet.</summary>
    Public Shared Function Input_Box(ByVal sPrompt As String, ByVal sTitle As String, ByVal sSubTitel As String, ByVal sDetails As String, _
                                     ByVal isPassword As Boolean, ByVal isError As Boolean) As String
        Using f As New frmInputBox(sTitle, sSubTitel, sPrompt, sDetails, isPassword)
            f.ShowDialog()
            Return f.pRetText
        End Using
    End Function
End Class
End Namespace
