' Stand-in for the ACE OLE DB provider behind System.Data.OleDb (Mono's OleDb classes throw
' NotImplementedException): an Access data source (.accdb) is an SQLite database file opened
' through Mono.Data.Sqlite; the database password is ignored. Only the members the parts call.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Friend ReadOnly Sqlite As New SqliteConnection
        ' the open workbook of an Excel data source (OleDbExcel.vb; client only)
        Friend Excel As Object

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(AccessFormat))
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String = ""

        ''' <summary>
        ''' Opens the file named by Data Source; like ACE, a missing file is an error.
        ''' </summary>
        Public Overrides Sub Open()
            Dim builder As New DbConnectionStringBuilder With {.ConnectionString = ConnectionString}
            If builder.ContainsKey("Extended Properties") AndAlso builder("Extended Properties").ToString.StartsWith("Excel") Then
#If CLIENT Then
                Excel = New ExcelWorkbook(builder("Data Source").ToString) : Exit Sub
#End If
                Throw New NotSupportedException("Excel data sources are not served by this stand-in.")
            End If
            Sqlite.ConnectionString = "Data Source=" & builder("Data Source").ToString.Replace("\"c, IO.Path.DirectorySeparatorChar) & ";FailIfMissing=True"
            Sqlite.Open()
        End Sub

        Public Overrides Sub Close()
            If Excel IsNot Nothing Then Excel.Save() : Excel = Nothing
            Sqlite.Close()
        End Sub

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If Excel IsNot Nothing Then Return ConnectionState.Open
                Return Sqlite.State
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Sqlite.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Sqlite.ServerVersion
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

    End Class

    ''' <summary>
    ''' Access's Format(value, format) for dates, as the SQL uses it: Format([Vreme],'HH:mm:ss').
    ''' </summary>
    <SqliteFunction(Name:="Format", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public NotInheritable Class AccessFormat
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            If IsDBNull(args(0)) Then Return DBNull.Value
            Return Convert.ToDateTime(args(0), Globalization.CultureInfo.InvariantCulture).ToString(args(1).ToString, Globalization.CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
