' Stands in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine): only the members the
' client calls. Plain: a report is the file it was loaded from, its text objects, its data and its selection
' formula. The .rpt file is a plain layout of this stand-in, one item a line ("'" starts a comment):
'   Text <name>                                 a text object
'   Table <table>                               the data table the report lists
'   Lookup <column> <table> <key> <shown>       shows <shown> of the <table> row whose <key> is the column's value
' The viewer (CrystalReportViewer) shows the text objects and the listed rows.
Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Public ReadOnly Property FileName As String = ""
        Public ReadOnly Property ReportDefinition As New ReportDefinition
        Public ReadOnly Property DataSource As Data.DataSet
        Public Property RecordSelectionFormula As String = ""

        Private strTable As String = ""
        Private ReadOnly listLookups As New List(Of String())

        Public Sub Load(ByVal filename As String)
            If Not IO.File.Exists(filename) Then Throw New IO.FileNotFoundException("Load report failed.", filename)
            _FileName = filename
            ReportDefinition.ReportObjects.Clear()
            listLookups.Clear()
            For Each strLine As String In IO.File.ReadAllLines(filename)
                Dim arrItem() As String = strLine.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                If arrItem.Length < 2 Then Continue For
                Select Case arrItem(0)
                    Case "Text" : ReportDefinition.ReportObjects.Add(New TextObject With {.Name = arrItem(1)})
                    Case "Table" : strTable = arrItem(1)
                    Case "Lookup" : If arrItem.Length = 5 Then listLookups.Add(arrItem)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' The rows the report lists: its table with each lookup column showing the looked-up value.
        ''' </summary>
        Friend Function Records() As Data.DataTable
            If DataSource Is Nothing OrElse Not DataSource.Tables.Contains(strTable) Then Return Nothing
            Dim dtFrom As Data.DataTable = DataSource.Tables(strTable)
            Dim dtRecords As New Data.DataTable(strTable)
            For Each col As Data.DataColumn In dtFrom.Columns
                Dim blnLookup As Boolean = listLookups.Any(Function(l) l(1) = col.ColumnName)
                dtRecords.Columns.Add(col.ColumnName, If(blnLookup, GetType(String), col.DataType))
            Next
            For Each dr As Data.DataRow In dtFrom.Rows
                If dr.RowState = Data.DataRowState.Deleted Then Continue For
                Dim drNew As Data.DataRow = dtRecords.Rows.Add(dr.ItemArray)
                For Each arrLookup As String() In listLookups
                    If Not dtFrom.Columns.Contains(arrLookup(1)) OrElse Not DataSource.Tables.Contains(arrLookup(2)) Then Continue For
                    For Each drLookup As Data.DataRow In DataSource.Tables(arrLookup(2)).Rows
                        If drLookup(arrLookup(3)).Equals(dr(arrLookup(1))) Then drNew(arrLookup(1)) = drLookup(arrLookup(4))
                    Next
                Next
            Next
            Return dtRecords
        End Function

        Public Sub SetDataSource(ByVal dataSet As Data.DataSet)
            _DataSource = dataSet
        End Sub

        Public Sub Close()
            _FileName = ""
            _DataSource = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class ReportDefinition
        Public ReadOnly Property ReportObjects As New ReportObjects
    End Class

    Public Class ReportObjects
        Inherits Collections.ObjectModel.Collection(Of ReportObject)
    End Class

    Public MustInherit Class ReportObject
        Public Property Name As String = ""
    End Class

    Public Class TextObject
        Inherits ReportObject
        Public Property Text As String = ""
    End Class

End Namespace
