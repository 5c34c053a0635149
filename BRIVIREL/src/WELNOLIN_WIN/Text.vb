Namespace WELNOLIN_WIN
''' <summary>Hilfsfunktionen für Zeichenketten.</summary>
Public Class Text
    ''' <summary>Liefert den Text zwischen sStart und sEnde (mit beiden, wenn withMarks), oder sDefault, wenn einer fehlt.</summary>
    Public Shared Function WertAusString(ByVal sText As String, ByVal sStart As String, ByVal sEnde As String, _
                                         Optional ByVal withMarks As Boolean = False, Optional ByVal sDefault As String = "") As String
        Dim iStart As Integer = sText.IndexOf(sStart, StringComparison.Ordinal)
        If iStart = -1 Then Return sDefault
        Dim iEnde As Integer = sText.IndexOf(sEnde, iStart + sStart.Length, StringComparison.Ordinal)
        If iEnde = -1 Then Return sDefault
        If withMarks Then Return sText.Substring(iStart, iEnde + sEnde.Length - iStart)
        Return sText.Substring(iStart + sStart.Length, iEnde - iStart - sStart.Length)
    End Function

    ''' <summary>Dasselbe unter dem Namen, mit dem 007 und 016 es aufrufen.</summary>
    Public Shared Function get_WertAusString(ByVal sText As String, ByVal sStart As String, ByVal sEnde As String, _
                                             Optional ByVal withMarks As Boolean = False, Optional ByVal sDefault As String = "") As String
        Return WertAusString(sText, sStart, sEnde, withMarks, sDefault)
    End Function

    ''' <summary>Liefert iLength Zeichen ab iStart; mit fill wird ein kürzerer Rest mit fillChar auf iLength aufgefüllt.</summary>
    Public Shared Function SubString(ByVal sText As String, ByVal iStart As Integer, ByVal iLength As Integer, ByVal fill As Boolean, ByVal fillChar As Char) As String
        Dim s As String = If(sText.Length > iStart, sText.Substring(iStart, Math.Min(iLength, sText.Length - iStart)), "")
        Return If(fill, s.PadRight(iLength, fillChar), s)
    End Function

    ''' <summary>Sekunden seit 1.1.1970 (UTC) für eine lokale Zeit.</summary>
    Public Shared Function format_LocalTimeToUnixTimeStamp(ByVal dLocal As Date) As Long
        Return CLng((dLocal.ToUniversalTime() - New Date(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
    End Function
End Class
End Namespace
