' Copies a Hashtable's entries into a two-column key/value DataTable and returns a DataView over
' it, sorted by value first and key second.
Namespace WELNOLIN_WIN
Partial Public Class Data
    ''' <summary>Wird für Sortierung von Datatable.DefaultView verwendet. Verwendet automatisch die Wert-Spalte für die Sortierung</summary>
    Shared Function SortHashtable(ByVal oHash As Hashtable, Optional ByVal keySort As String = "ASC", Optional ByVal valueSort As String = "ASC") As DataView
        Dim oDt As New DataTable
        Dim ifSort As IDictionaryEnumerator
        Dim oCurr As DictionaryEntry
        ' These columns are given no type, so they hold strings and sort as text: "10" comes
        ' before "9".
        oDt.Columns.Add(New DataColumn("key"))
        oDt.Columns.Add(New DataColumn("value"))
        ifSort = oHash.GetEnumerator
        While ifSort.MoveNext
            oCurr = ifSort.Current
            Dim oRow As DataRow = oDt.NewRow
            oRow("key") = oCurr.Key
            oRow("value") = oCurr.Value
            oDt.Rows.Add(oRow)
        End While
        ' With the defaults the sort string is "value ASC, key ASC". Passing valueSort "DESC"
        ' gives "value DESC, key ASC".
        Dim oView As DataView = New DataView(oDt) With {
            .Sort = ("value " + (valueSort + (", key " + keySort)))
        }
        Return oView
    End Function

End Class
End Namespace
