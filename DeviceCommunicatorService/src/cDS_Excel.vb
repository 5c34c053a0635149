Imports System.IO
Imports ClosedXML.Excel

Namespace cDS_Excel
    ''' <summary>
    ''' Writes pDatensatz as an .xlsx sheet (column names in row 1) to pPfad\pDateiname, or with
    ''' pSchreibmodus below the rows of the file's first sheet. pExcelStart opens the file afterwards.
    ''' </summary>
    Public Class cDS_Excel
        Public Property pDateiname As String
        Public Property pPfad As String
        Public Property pExcelStart As Boolean
        Public Property pDatensatz As DataTable
        Public Property pSchreibmodus As Boolean

        Public Sub SaveData()
            Directory.CreateDirectory(pPfad)
            Dim sFile As String = Path.Combine(pPfad, pDateiname)
            Dim wb As XLWorkbook
            Dim ws As IXLWorksheet
            ' iRow holds the last row already filled, and each data row increments it before
            ' writing. A new sheet therefore gets its data from row 2, below the header.
            Dim iRow As Integer = 1
            ' Append mode applies only when the file exists. Otherwise a new workbook with a
            ' header row is built, even with pSchreibmodus True.
            If pSchreibmodus AndAlso File.Exists(sFile) Then
                wb = New XLWorkbook(sFile)
                ws = wb.Worksheet(1)
                ' Rows continue after the last used row of sheet 1. A sheet with a header and 3
                ' rows gives 4, so new data starts at row 5. No header is written, and columns are
                ' filled by position.
                iRow = ws.LastRowUsed().RowNumber()
            Else
                wb = New XLWorkbook
                ' A DataTable without a name gets a sheet named "Scans".
                ws = wb.AddWorksheet(If(pDatensatz.TableName = "", "Scans", pDatensatz.TableName))
                For iCol As Integer = 0 To pDatensatz.Columns.Count - 1
                    ws.Cell(1, iCol + 1).Value = pDatensatz.Columns(iCol).ColumnName
                Next
            End If
            ' The workbook is disposed after SaveAs, whichever branch created it.
            Using wb
                For Each dr As DataRow In pDatensatz.Rows
                    iRow += 1
                    For iCol As Integer = 0 To pDatensatz.Columns.Count - 1
                        ' Every value goes in as text through ToString, so numbers and dates
                        ' become strings and DBNull becomes an empty cell.
                        ws.Cell(iRow, iCol + 1).Value = dr(iCol).ToString
                    Next
                Next
                ' SaveAs overwrites sFile. In append mode this is the same path the workbook was
                ' opened from.
                wb.SaveAs(sFile)
            End Using
            ' Process.Start with a file path opens the file in the program associated with .xlsx.
            If pExcelStart Then Process.Start(sFile)
        End Sub
    End Class
End Namespace
