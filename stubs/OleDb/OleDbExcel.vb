' Stand-in for the Excel side of the ACE OLE DB provider (Extended Properties='Excel …'): the workbook
' named by Data Source (.xls or .xlsx, told by its content) is read and written through NPOI. As with
' HDR=YES, the sheet's first row names the columns. Only the statements the client runs:
' SELECT * FROM [Sheet1$] (every cell as text, an empty cell as null) and
' INSERT INTO [Sheet1$] (columns) VALUES (?, …) (a new row after the last one; saved on Close).
' Compiled in the client only (CLIENT), the one part that opens workbooks.
#If CLIENT Then
Namespace Global.System.Data.OleDb

    Public NotInheritable Class ExcelWorkbook

        Private ReadOnly strPath As String
        Private ReadOnly wb As NPOI.SS.UserModel.IWorkbook
        Private blnChanged As Boolean

        Public Sub New(path As String)
            strPath = path.Replace("\"c, IO.Path.DirectorySeparatorChar)
            Using ms As New IO.MemoryStream(IO.File.ReadAllBytes(strPath))
                wb = NPOI.SS.UserModel.WorkbookFactory.Create(ms)
            End Using
        End Sub

        ' ExecuteReader: a SELECT, or an INSERT as the data adapter's Update runs it (no rows back)
        Public Function Read(strSql As String, params As OleDbParameterCollection) As Common.DbDataReader
            If strSql.TrimStart.StartsWith("INSERT", StringComparison.OrdinalIgnoreCase) Then
                Insert(strSql, params)
                Return New DataTable().CreateDataReader
            End If
            Dim sheet As NPOI.SS.UserModel.ISheet = fnSheet(strSql, "^\s*SELECT\s+\*\s+FROM\s+\[(.+?)\$\]\s*$")
            Dim fmt As New NPOI.SS.UserModel.DataFormatter(Globalization.CultureInfo.InvariantCulture)
            Dim eval As NPOI.SS.UserModel.IFormulaEvaluator = wb.GetCreationHelper.CreateFormulaEvaluator
            Dim dt As New DataTable
            For Each strName As String In fnHeader(sheet)
                dt.Columns.Add(strName, GetType(String))
            Next
            For r As Integer = sheet.FirstRowNum + 1 To sheet.LastRowNum
                Dim row As NPOI.SS.UserModel.IRow = sheet.GetRow(r)
                If row Is Nothing Then Continue For
                Dim arrValues(dt.Columns.Count - 1) As Object
                For c As Integer = 0 To dt.Columns.Count - 1
                    Dim strText As String = If(row.GetCell(c) Is Nothing, "", fmt.FormatCellValue(row.GetCell(c), eval))
                    arrValues(c) = If(strText = "", DBNull.Value, strText)
                Next
                ' rows with no value at all are left out
                If arrValues.Any(Function(v) Not IsDBNull(v)) Then dt.Rows.Add(arrValues)
            Next
            Return dt.CreateDataReader
        End Function

        Public Function Insert(strSql As String, params As OleDbParameterCollection) As Integer
            Dim sheet As NPOI.SS.UserModel.ISheet = fnSheet(strSql, "^\s*INSERT\s+INTO\s+\[(.+?)\$\]\s*\((.*)\)\s*VALUES\s*\(.*\)\s*$")
            Dim listHeader As List(Of String) = fnHeader(sheet)
            Dim arrColumns() As String = Text.RegularExpressions.Regex.Match(strSql, "\((.*?)\)").Groups(1).Value.Split(","c)
            Dim row As NPOI.SS.UserModel.IRow = sheet.CreateRow(sheet.LastRowNum + 1)
            For i As Integer = 0 To arrColumns.Length - 1
                Dim strColumn As String = arrColumns(i).Trim.TrimStart("["c).TrimEnd("]"c)
                If Not listHeader.Contains(strColumn) Then Throw New InvalidOperationException("No column '" & strColumn & "' in the sheet.")
                Dim value As Object = DirectCast(params(i), OleDbParameter).ProviderValue
                If Not IsDBNull(value) Then row.CreateCell(listHeader.IndexOf(strColumn)).SetCellValue(value.ToString)
            Next
            blnChanged = True
            Return 1
        End Function

        Public Sub Save()
            If Not blnChanged Then Exit Sub
            Using fs As New IO.FileStream(strPath, IO.FileMode.Create)
                wb.Write(fs)
            End Using
            blnChanged = False
        End Sub

        Private Function fnSheet(strSql As String, strPattern As String) As NPOI.SS.UserModel.ISheet
            Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(strSql, strPattern, Text.RegularExpressions.RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New NotSupportedException("Not served by this stand-in: " & strSql)
            fnSheet = wb.GetSheet(m.Groups(1).Value)
            If fnSheet Is Nothing Then Throw New InvalidOperationException("The workbook has no sheet '" & m.Groups(1).Value & "'.")
        End Function

        ' the first row's cells; an empty one is named F<column number>, as ACE names it
        Private Function fnHeader(sheet As NPOI.SS.UserModel.ISheet) As List(Of String)
            fnHeader = New List(Of String)
            Dim row As NPOI.SS.UserModel.IRow = sheet.GetRow(sheet.FirstRowNum)
            If row Is Nothing Then Return fnHeader
            For c As Integer = 0 To row.LastCellNum - 1
                Dim strName As String = If(row.GetCell(c) Is Nothing, "", row.GetCell(c).ToString.Trim)
                fnHeader.Add(If(strName = "", "F" & (c + 1).ToString, strName))
            Next
        End Function

    End Class

End Namespace
#End If
