Imports System.IO

Namespace cDS_Datei
    ''' <summary>
    ''' Writes pDatensatz to pPfad\pDateiname: with pFormatvorlage as pFormatTop, pFormatBody once per row
    ''' ([col.Name] and [col.row] filled) and pFormatBottom; else one line per row, values joined by
    ''' pTrennzeichen. pSchreibmodus True appends to an existing file. pExEnabled then starts pExProg.
    ''' </summary>
    Public Class cDS_Datei
        Public Property pDateiname As String
        Public Property pPfad As String
        Public Property pDatensatz As DataTable
        Public Property pExEnabled As Boolean
        Public Property pExProg As String
        Public Property pExParam As String
        Public Property pFormatTop As String
        Public Property pFormatBody As String
        Public Property pFormatBottom As String
        Public Property pFormatvorlage As Boolean
        Public Property pSchreibmodus As Boolean
        Public Property pTrennzeichen As String

        Public Sub SaveData()
            Dim sb As New System.Text.StringBuilder
            If pFormatvorlage Then sb.Append(pFormatTop)
            For iRow As Integer = 0 To pDatensatz.Rows.Count - 1
                Dim dr As DataRow = pDatensatz.Rows(iRow)
                If pFormatvorlage Then
                    Dim sBody As String = pFormatBody.Replace("[col.row]", (iRow + 1).ToString)
                    For Each col As DataColumn In pDatensatz.Columns
                        sBody = sBody.Replace("[col." & col.ColumnName & "]", dr(col).ToString)
                    Next
                    sb.Append(sBody)
                Else
                    sb.AppendLine(String.Join(pTrennzeichen, dr.ItemArray))
                End If
            Next
            If pFormatvorlage Then sb.Append(pFormatBottom)
            Directory.CreateDirectory(pPfad)
            Dim sFile As String = Path.Combine(pPfad, pDateiname)
            If pSchreibmodus Then File.AppendAllText(sFile, sb.ToString) Else File.WriteAllText(sFile, sb.ToString)
            If pExEnabled Then Process.Start(pExProg, pExParam)
        End Sub
    End Class
End Namespace
