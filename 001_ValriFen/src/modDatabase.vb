' Holds the application-wide DataTables that other modules read, and builds an OLE DB adapter for
' moving user rows to and from an Excel worksheet. The shared tables are created empty here and
' filled elsewhere; the report module copies gdtEvents, gdtUsers and gdtAL to build report
' datasets. subSetdaExcel needs an existing connection and returns the adapter through its ByRef
' argument, which replaces whatever the caller held.
Imports System.Data.OleDb

Module modDatabase
    ''' <summary>
    ''' Each table is created once, when the module is first used, and shared by every caller, so
    ''' changes made through one reference are seen by all readers.
    ''' </summary>
    Friend gdtUsers As New DataTable
    Friend gdtDepartments As New DataTable
    Friend gdtReaders As New DataTable
    Friend gdtWiegand As New DataTable 'bits from wiegand protocol
    Friend gdtAL As New DataTable
    Friend gdtOperators As New DataTable
    Friend gdtRType As New DataTable
    Friend gdtSistem As New DataTable
    Friend gdtPortals As New DataTable
    Friend gdtEvents As New DataTable
    Friend gdtReports As New DataTable
    Friend gdtDesktopRType As New DataTable

    Friend Sub subSetdaExcel(ByRef xlsdaExcel As OleDbDataAdapter, ByRef xlsConnection As OleDbConnection)
        ' Selecting from [Sheet1$] reads the first sheet's used range, with its header row taken
        ' as column names.
        xlsdaExcel = New OleDbDataAdapter("SELECT * FROM [Sheet1$]", xlsConnection)
        ' OLE DB binds the ? markers by position, not by name, so the parameters below must be
        ' added in exactly this column order: 9 named fields, F0 to F9, then FutureUse1 to
        ' FutureUse14, 33 in all.
        xlsdaExcel.InsertCommand = New OleDbCommand("INSERT INTO [Sheet1$] ([User], ID, [Key Code], Department, [Access Level], [Valid From], [Valid Until], [Site Code], [User Code], F0, F1, F2, F3, F4, F5, F6, F7, F8, F9, FutureUse1, FutureUse2, FutureUse3, FutureUse4, FutureUse5, FutureUse6, FutureUse7, FutureUse8, FutureUse9, FutureUse10, FutureUse11, FutureUse12, FutureUse13, FutureUse14) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", xlsConnection)
        xlsdaExcel.InsertCommand.Parameters.Add("@User", OleDbType.VarWChar, 50, "User")
        xlsdaExcel.InsertCommand.Parameters.Add("@ID", OleDbType.VarWChar, 50, "ID")
        xlsdaExcel.InsertCommand.Parameters.Add("@Key Code", OleDbType.VarWChar, 50, "Key Code")
        xlsdaExcel.InsertCommand.Parameters.Add("@Department", OleDbType.VarWChar, 50, "Department")
        xlsdaExcel.InsertCommand.Parameters.Add("@Access Level", OleDbType.VarWChar, 50, "Access Level")
        xlsdaExcel.InsertCommand.Parameters.Add("@Valid From", OleDbType.VarWChar, 50, "Valid From")
        xlsdaExcel.InsertCommand.Parameters.Add("@Valid Until", OleDbType.VarWChar, 50, "Valid Until")
        xlsdaExcel.InsertCommand.Parameters.Add("@Site Code", OleDbType.VarWChar, 50, "Site Code")
        xlsdaExcel.InsertCommand.Parameters.Add("@User Code", OleDbType.VarWChar, 50, "User Code")

        For i As Integer = 0 To 9
            ' The F columns get size -1 instead of 50; each SourceColumn lets adapter.Update fill
            ' the value from the DataTable column of the same name.
            xlsdaExcel.InsertCommand.Parameters.Add("@F" & i.ToString, OleDbType.VarWChar, -1, "F" & i.ToString)
        Next
        For i As Integer = 1 To 14
            xlsdaExcel.InsertCommand.Parameters.Add("@FutureUse" & i.ToString, OleDbType.VarWChar, 50, "FutureUse" & i.ToString)
        Next
    End Sub
End Module
