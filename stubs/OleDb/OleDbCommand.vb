' Stand-in for System.Data.OleDb's command and parameters over the ACE provider (see
' OleDbConnection.vb): the statement runs in SQLite as written, with ? parameters bound by
' position. Only the members the parts call.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private ReadOnly colParameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            DbConnection = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean = True
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both
        Protected Overrides Property DbConnection As DbConnection
        Protected Overrides Property DbTransaction As DbTransaction

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return colParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return colParameters
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            If DirectCast(DbConnection, OleDbConnection).Excel IsNot Nothing Then Return DirectCast(DbConnection, OleDbConnection).Excel.Read(CommandText, colParameters)
            Return SqliteStatement().ExecuteReader(behavior)
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            If DirectCast(DbConnection, OleDbConnection).Excel IsNot Nothing Then Return DirectCast(DbConnection, OleDbConnection).Excel.Insert(CommandText, colParameters)
            Using cmd As SqliteCommand = SqliteStatement()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = SqliteStatement()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        ''' <summary>
        ''' Does nothing in this stub, whereas the real OleDbCommand prepares the statement on the
        ''' provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, whereas the real command asks the provider to stop a running
        ''' statement.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' The statement as SQLite runs it: an Access date literal #M/d/yyyy# becomes the text
        ''' SQLite keeps dates as, and each parameter value is converted as ACE converts it.
        ''' </summary>
        Private Function SqliteStatement() As SqliteCommand
            Dim strSql As String = Regex.Replace(CommandText, "#(\d{1,2}/\d{1,2}/\d{4})#",
                Function(m) DateTime.ParseExact(m.Groups(1).Value, "M/d/yyyy", Globalization.CultureInfo.InvariantCulture).ToString("\'yyyy-MM-dd HH:mm:ss\'"))
            Dim cmd As New SqliteCommand(strSql, DirectCast(DbConnection, OleDbConnection).Sqlite)
            For Each p As OleDbParameter In colParameters
                cmd.Parameters.Add(New SqliteParameter With {.Value = p.ProviderValue()})
            Next
            Return cmd
        End Function

    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        ''' <summary>
        ''' This defaults to VarWChar until it is set, so ProviderValue turns any other Value into
        ''' text. The real OleDbParameter infers its type from Value when none is set. Setting
        ''' DbType here also leaves OleDbType unchanged, while in the real class the two follow each
        ''' other.
        ''' </summary>
        Public Property OleDbType As OleDbType = OleDbType.VarWChar
        Public Overrides Property DbType As DbType = DbType.String
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        ''' <summary>
        ''' Does nothing in this stub, so OleDbType stays as set. The real OleDbParameter would
        ''' infer the type from Value again.
        ''' </summary>
        Public Overrides Sub ResetDbType()
        End Sub

        ''' <summary>
        ''' The value converted to the parameter's OleDbType; a DBDate keeps only the date.
        ''' </summary>
        Friend Function ProviderValue() As Object
            If Value Is Nothing OrElse IsDBNull(Value) Then Return DBNull.Value
            Select Case OleDbType
                Case OleDbType.Boolean : Return CBool(Value)
                Case OleDbType.UnsignedTinyInt : Return CByte(Value)
                Case OleDbType.Integer : Return CInt(Value)
                Case OleDbType.BigInt : Return CLng(Value)
                Case OleDbType.Double : Return CDbl(Value)
                Case OleDbType.Date : Return CDate(Value)
                Case OleDbType.DBDate : Return CDate(Value).Date
                Case OleDbType.VarWChar : Return CStr(Value)
            End Select
            Return Value
        End Function

    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly lst As New List(Of OleDbParameter)

        ''' <summary>
        ''' Add(name, type), Add(name, type, size) and Add(name, type, size, sourceColumn).
        ''' </summary>
        Public Overloads Function Add(parameterName As String, oleDbType As OleDbType, Optional size As Integer = 0, Optional sourceColumn As String = "") As OleDbParameter
            Dim p As New OleDbParameter With {.ParameterName = parameterName, .OleDbType = oleDbType, .Size = size, .SourceColumn = sourceColumn}
            lst.Add(p)
            Return p
        End Function

        Public Overrides Function Add(value As Object) As Integer
            lst.Add(DirectCast(value, OleDbParameter))
            Return lst.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each value As Object In values
                Add(value)
            Next
        End Sub

        Public Overrides Sub Clear()
            lst.Clear()
        End Sub

        Public Overrides Function Contains(value As Object) As Boolean
            Return lst.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(lst, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return lst.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return lst
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return lst.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return lst(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return lst(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return lst.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return lst.FindIndex(Function(p) p.ParameterName = parameterName)
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            lst.Insert(index, DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            lst.Remove(DirectCast(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            lst.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            lst.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            lst(index) = DirectCast(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            lst(IndexOf(parameterName)) = DirectCast(value, OleDbParameter)
        End Sub

    End Class

End Namespace
