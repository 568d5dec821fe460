' Stand-in for System.Data.OleDb's data adapter over the ACE provider (see OleDbConnection.vb):
' Fill and Update are System.Data.Common's. Only the members the parts call.
Imports System.Data.Common

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Sub New()
        End Sub

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property UpdateCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.UpdateCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.DeleteCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property

        ''' <summary>
        ''' ACE reads an AutoNumber as Integer, while SQLite's INTEGER PRIMARY KEY reads as Int64:
        ''' the columns a fill adds are created first, with the types ACE gives.
        ''' </summary>
        Protected Overrides Function Fill(dataTables() As DataTable, dataReader As IDataReader, startRecord As Integer, maxRecords As Integer) As Integer
            For Each dt As DataTable In dataTables
                For i As Integer = 0 To dataReader.FieldCount - 1
                    If Not dt.Columns.Contains(dataReader.GetName(i)) Then
                        dt.Columns.Add(dataReader.GetName(i), If(dataReader.GetDataTypeName(i) = "INTEGER", GetType(Integer), dataReader.GetFieldType(i)))
                    End If
                Next
            Next
            Return MyBase.Fill(dataTables, dataReader, startRecord, maxRecords)
        End Function

    End Class

End Namespace
