Imports System.Data.SqlClient
Imports System.Data.OleDb

Public Class frmLogin

  Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK1.Click
    ' An empty operator choice does not attempt a login; focus just moves to the password box and
    ' the handler stops.
    If listOperator.Text = "" Then
      Me.ActiveControl = txtPassword
      Exit Sub
    End If
    ' The DataTable.Select filter matches both Name and Lozinka against the loaded rows, with
    ' single quotes doubled so that input such as O'Neil is compared literally rather than ending
    ' the string literal. If no row matches, nothing happens and the form stays open for another
    ' try.
    If Not IsNothing(dtOperators.Select("Name = '" & listOperator.Text.Replace("'", "''") & "' AND Lozinka = '" & txtPassword.Text.Replace("'", "''") & "'").FirstOrDefault) Then
      frmServerSetup.Show()
      Me.Close()
    End If
  End Sub

  ''' <summary>
  ''' Closes the login form without opening the setup form.
  ''' </summary>
  Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    Me.Close()
  End Sub

  ''' <summary>
  ''' Filled once in frmLogin_Load and then only read by OK_Click, so credential checks run against
  ''' this in-memory copy and not a live query.
  ''' </summary>
  Private dtOperators As DataTable

  Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim oleDbDAOpereters As OleDbDataAdapter
    Dim sqlDBDAOperatora As SqlClient.SqlDataAdapter
    Dim oleDbDAOpereters_B As OleDbDataAdapter
    dtOperators = New DataTable
    ' "Access" reads operators through gaccConnection. Any other value first copies the SQL Server
    ' settings from gdtSistem, whose rows are keyed by Parameter with the setting in Value1. First
    ' throws if any of those parameter rows is missing.
    Select Case gstrDBType
      Case "Access"
        oleDbDAOpereters = New OleDbDataAdapter("SELECT * FROM Operators", gaccConnection)
        oleDbDAOpereters.Fill(dtOperators)
        oleDbDAOpereters = Nothing
      Case Else
        gstSQLDatabase.DataSource = gdtSistem.Select("Parameter = '" & "DataSource" & "'").First.Item("Value1").ToString
        gstSQLDatabase.Port = gdtSistem.Select("Parameter = '" & "SQLServerPort" & "'").First.Item("Value1").ToString
        gstSQLDatabase.InitialCatalog = gdtSistem.Select("Parameter = '" & "InitialCatalog" & "'").First.Item("Value1").ToString
        gstSQLDatabase.IntegratedSecurity = gdtSistem.Select("Parameter = '" & "IntegratedSecurity" & "'").First.Item("Value1").ToString
        gstSQLDatabase.UserInstance = gdtSistem.Select("Parameter = '" & "UserInstance" & "'").First.Item("Value1").ToString
        gstSQLDatabase.ConnectTimeout = gdtSistem.Select("Parameter = '" & "ConnectTimeout" & "'").First.Item("Value1").ToString
        gstSQLDatabase.Trusted_Connection = gdtSistem.Select("Parameter = '" & "Trusted_Connection" & "'").First.Item("Value1").ToString
        gstSQLDatabase.DBUser = gdtSistem.Select("Parameter = '" & "DBUser" & "'").First.Item("Value1").ToString
        gstSQLDatabase.DBPassword = gdtSistem.Select("Parameter = '" & "DBPassword" & "'").First.Item("Value1").ToString
        gstSQLDatabase.AttachDbFilename = gdtSistem.Select("Parameter = '" & "AttachDbFilename" & "'").First.Item("Value1").ToString

        ' The _S parameters fill a second, parallel set of the same ten settings.
        gstSQLDatabase.DataSource_STRING = gdtSistem.Select("Parameter = '" & "DataSource_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.Port_STRING = gdtSistem.Select("Parameter = '" & "SQLServerPort_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.InitialCatalog_STRING = gdtSistem.Select("Parameter = '" & "InitialCatalog_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.IntegratedSecurity_STRING = gdtSistem.Select("Parameter = '" & "IntegratedSecurity_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.UserInstance_STRING = gdtSistem.Select("Parameter = '" & "UserInstance_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.ConnectTimeout_STRING = gdtSistem.Select("Parameter = '" & "ConnectTimeout_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.Trusted_Connection_STRING = gdtSistem.Select("Parameter = '" & "Trusted_Connection_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.DBUser_STRING = gdtSistem.Select("Parameter = '" & "DBUser_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.DBPassword_STRING = gdtSistem.Select("Parameter = '" & "DBPassword_S" & "'").First.Item("Value1").ToString
        gstSQLDatabase.AttachDbFilename_STRING = gdtSistem.Select("Parameter = '" & "AttachDbFilename_S" & "'").First.Item("Value1").ToString

        ' Called only after all twenty gstSQLDatabase values have been assigned.
        Call subSetirajConnectionString()
        Try
          sqlDBDAOperatora = New SqlDataAdapter("SELECT * FROM Operators", gsqlConnection)
          sqlDBDAOperatora.Fill(dtOperators)
          sqlDBDAOperatora = Nothing
        Catch objException As Exception
          MsgBox("SQL Connection Failed! Login with Operator from Access Database!")
          oleDbDAOpereters_B = New OleDbDataAdapter("SELECT * FROM Operators", gaccConnection)
          oleDbDAOpereters_B.Fill(dtOperators)
          oleDbDAOpereters_B = Nothing
        End Try
    End Select

    ' Only the Name column is shown, in the order the rows were returned.
    For Each rShow As DataRow In dtOperators.Rows
      listOperator.Items.Add(rShow("Name"))
    Next
    ' Preselecting the first entry lets Enter then a password log in without touching the list.
    If listOperator.Items.Count > 0 Then listOperator.SelectedItem = listOperator.Items.Item(0)
    Me.ActiveControl = listOperator

  End Sub

  ''' <summary>
  ''' Enter in the list moves straight to the password, matching the keyboard flow in
  ''' txtPassword_KeyUp.
  ''' </summary>
  Private Sub listOperator_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listOperator.KeyUp
    If e.KeyCode = Keys.Enter Then
      Me.ActiveControl = txtPassword
    End If
  End Sub


  Private Sub txtPassword_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtPassword.KeyUp
    If e.KeyCode = Keys.Enter Then
      ' OK_Click does not read its sender or event arguments, so passing Nothing is enough to
      ' reuse it.
      Call OK_Click(Nothing, Nothing)
    End If
  End Sub

  Friend Function ConvertByteToBoolean(ByVal str As Byte) As Boolean
    ' The implicit Byte to Boolean conversion gives False for 0 and True for any other value, for
    ' example 1 or 255.
    Return str
  End Function

  Private Sub txtPassword_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
    ' And binds tighter than Or, so each pair forms an ASCII range: 45–57 ('-', '.', '/', digits),
    ' 65–90 (A–Z), 97–122 (a–z), plus 8 (Backspace) and 13 (Enter). Setting Handled blocks every
    ' other character, such as a space (32).
    e.Handled = Not (Asc(e.KeyChar) > 44 And Asc(e.KeyChar) < 58 Or Asc(e.KeyChar) > 64 And Asc(e.KeyChar) < 91 Or _
      Asc(e.KeyChar) > 96 And Asc(e.KeyChar) < 123 Or Asc(e.KeyChar) = 8 Or Asc(e.KeyChar) = 13)
  End Sub
End Class
