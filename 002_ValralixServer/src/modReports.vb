' Builds system-event report data. fnSystemReport parses a pipe-separated request and combines an
' Event filter with the date and time fragment from fnAddTimeFilter. For Access it reads one
' monthly file per month from fnCreateListOfMonths; otherwise it reads from SQL Server.
' subReportDatabaseFill_With_UTC_DateTime marks DateTime columns as UTC before appending rows.
' fnAddTimeTitle builds the matching heading, and the small helpers count weekdays and build
' Godina/Mesec filter fragments.
Imports System.IO.File
Imports System.Globalization

Module modReports

    Friend Function fnCreateListOfMonths(dateFrom As DateTime, dateTo As DateTime) As System.Collections.Generic.List(Of String)
        Dim listOfMonthss As New List(Of String)
        Dim strVnesDatabase As String
        ' The loop runs once more than the absolute month difference, so a range from November to
        ' the following January gives DateDiff 2 and three files; dateFrom always steps forward,
        ' even when dateTo is earlier.
        For i As Integer = 0 To Math.Abs(DateDiff(DateInterval.Month, dateFrom, dateTo))
            strVnesDatabase = My.Application.Info.DirectoryPath & "\Database\" & Format(dateFrom, "yyyy MM") & ".accdb"
            ' A missing monthly file is created by copying Nastani.accdb, so every returned path
            ' exists before anything connects to it.
            If Exists(strVnesDatabase) = False Then
                System.IO.File.Copy(My.Application.Info.DirectoryPath & "\Database\Nastani.accdb", strVnesDatabase)
            End If
            listOfMonthss.Add(strVnesDatabase)
            dateFrom = dateFrom.AddMonths(1)
        Next
        Return listOfMonthss
    End Function


    Friend Function fnAddTimeFilter(dateStart As DateTime, dateEnd As DateTime, timeStart As DateTime, timeEnd As DateTime, blnRepeat As Boolean) As String
        On Error Resume Next
        Select Case gstrDBType
            Case "Access"
                ' One day is added to dateEnd so that BETWEEN covers all of that day; an end on
                ' day 5 gives an upper bound of midnight on day 6, and that midnight itself is
                ' included.
                fnAddTimeFilter = " AND (Vreme BETWEEN #" & dateStart.ToString("M/d/yyyy", CultureInfo.InvariantCulture) & "# AND #" & dateEnd.AddDays(1).ToString("M/d/yyyy", CultureInfo.InvariantCulture) & "#)"
                If blnRepeat Then
                    ' With start not after end the window lies within one day and both bounds must
                    ' hold. Otherwise it wraps past midnight, so either bound is enough: 22:00 to
                    ' 06:00 gives >= '22:00:00' OR <= '06:00:59'.
                    If timeStart <= timeEnd Then
                        ' Seconds of 00 and 59 make whole minutes inclusive, and fixed-width
                        ' zero-padded HH:mm:ss strings compare correctly as text.
                        fnAddTimeFilter = fnAddTimeFilter & " AND (Format([Vreme],'HH:mm:ss') >= '" & timeStart.ToString("HH:mm:00", CultureInfo.InvariantCulture) & _
                                                   "') AND (Format([Vreme],'HH:mm:ss') <= '" & timeEnd.ToString("HH:mm:59", CultureInfo.InvariantCulture) & "')"
                    Else
                        fnAddTimeFilter = fnAddTimeFilter & " AND ((Format([Vreme],'HH:mm:ss') >= '" & timeStart.ToString("HH:mm:00", CultureInfo.InvariantCulture) & _
                                                   "') OR (Format([Vreme],'HH:mm:ss') <= '" & timeEnd.ToString("HH:mm:59", CultureInfo.InvariantCulture) & "'))"
                    End If
                End If
            Case Else
                fnAddTimeFilter = " AND (Vreme BETWEEN '" & dateStart.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "' AND '" & dateEnd.AddDays(1).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "')"
                If blnRepeat Then
                    If timeStart <= timeEnd Then
                        ' Style 108 in CONVERT yields hh:mi:ss, the same shape as the Access
                        ' Format call, so the string comparisons work the same way on both
                        ' databases.
                        fnAddTimeFilter = fnAddTimeFilter & " AND (CONVERT(VARCHAR(10),Vreme,108) >= '" & timeStart.ToString("HH:mm:00", CultureInfo.InvariantCulture) & _
                                                   "' AND CONVERT(VARCHAR(10),Vreme,108) <= '" & timeEnd.ToString("HH:mm:59", CultureInfo.InvariantCulture) & "')"
                    Else
                        fnAddTimeFilter = fnAddTimeFilter & " AND (CONVERT(VARCHAR(10),Vreme,108) >= '" & timeStart.ToString("HH:mm:00", CultureInfo.InvariantCulture) & _
                                                   "' OR CONVERT(VARCHAR(10),Vreme,108) <= '" & timeEnd.ToString("HH:mm:59", CultureInfo.InvariantCulture) & "')"
                    End If
                End If
        End Select
    End Function

    Friend Function fnAddTimeTitle(dateStart As DateTime, dateEnd As DateTime, timeStart As DateTime, timeEnd As DateTime, blnRepeat As Boolean,
                                   Jazik As String) As String
        On Error Resume Next
        If blnRepeat Then
            ' The two times are swapped into ascending order, so the heading always shows the
            ' earlier time first.
            If timeStart > timeEnd Then
                Dim pomTime As DateTime
                pomTime = timeStart
                timeStart = timeEnd
                timeEnd = pomTime
            End If
            fnAddTimeTitle = Format(dateStart, "dd MMMM yyyy") & " - " & Format(dateEnd, "dd MMMM yyyy") & "  " & _
                My.Resources.ResourceManager.GetString("EachDay" & Jazik) & " " & Format(timeStart, "HH:mm") & " - " & Format(timeEnd, "HH:mm")
        Else
            fnAddTimeTitle = Format(dateStart, "dd MMMM yyyy") & " - " & Format(dateEnd, "dd MMMM yyyy")
        End If
    End Function

    Private Function fnFilterDenoviVtorMesec(dateTo As DateTime) As String
        Dim Denovi As String = ""
        ' Produces a leading-comma list ready to append to a column list; a dateTo on day 3 gives
        ' ", D1, D2, D3".
        For i As Integer = 1 To dateTo.Day
            Denovi = Denovi & ", D" & i.ToString
        Next
        Return Denovi
    End Function

    Private Function fnAddSQLFilterPrvMesec(Q As String, dateFrom As DateTime) As String
        'dodavane na SQL filter od prv mesec
        Dim Filter As String
        ' An empty Q starts a new WHERE clause; otherwise the year and month conditions are joined
        ' to the existing one with AND.
        If Q.Length = 0 Then
            Filter = " WHERE Godina = " & dateFrom.Year.ToString & " AND Mesec = " & dateFrom.Month.ToString
        Else
            Filter = Q & " AND Godina = " & dateFrom.Year.ToString & " AND Mesec = " & dateFrom.Month.ToString
        End If
        Return Filter
    End Function

    Private Function fnAddSQLFilterVtorMesec(Q As String, dateTo As DateTime) As String
        'dodavane na SQL filter od vtor mesec
        Dim Filter As String
        ' This mirrors the first-month helper but takes the year and month from dateTo.
        If Q.Length = 0 Then
            Filter = " WHERE Godina = " & dateTo.Year.ToString & " AND Mesec = " & dateTo.Month.ToString
        Else
            Filter = Q & " AND Godina = " & dateTo.Year.ToString & " AND Mesec = " & dateTo.Month.ToString
        End If
        Return Filter
    End Function

    Friend Function fnSystemReport(strReport As String, dateFrom As DateTime, dateTo As DateTime) As DataTable
        Try
            ' Field 0 is the event list, field 2 the repeat flag, fields 3 and 4 the time-of-day
            ' bounds and fields 5 and 6 the dates, which replace the dateFrom and dateTo
            ' arguments. A missing field or a parse failure lands in the Catch and returns
            ' Nothing.
            Dim stringovi() As String = Split(strReport, "|")
            Dim strEvents As String = stringovi(0)
            Dim strOd As String = stringovi(1)
            Dim bln2Days As Boolean = CBool(stringovi(2))
            Dim dateTimeStart As DateTime = DateTime.ParseExact(stringovi(3), "M/d/yyyy HH:mm", CultureInfo.InvariantCulture)
            Dim dateTimeEnd As DateTime = DateTime.ParseExact(stringovi(4), "M/d/yyyy HH:mm", CultureInfo.InvariantCulture)

            dateFrom = DateTime.ParseExact(stringovi(5), "M/d/yyyy", CultureInfo.InvariantCulture)
            dateTo = DateTime.ParseExact(stringovi(6), "M/d/yyyy", CultureInfo.InvariantCulture)

            Dim tabelaAlarmCause As New DataTable
            tabelaAlarmCause.TableName = "SystemEvents"
            Dim strFilterEvent As String = ""
            ' "0" selects every event above zero. Otherwise each entry goes through CInt, so only
            ' integers reach the IN list, and a non-numeric entry throws.
            If strEvents = "0" Then
                strFilterEvent = "Event > 0"
            Else
                Dim listEvents As New List(Of String)
                For Each strEvent As String In strEvents.Split(","c)
                    listEvents.Add(CInt(strEvent).ToString)
                Next
                strFilterEvent = "Event IN (" & String.Join(",", listEvents) & ")"
            End If
            Select Case gstrDBType
                Case "Access"
                    Dim listOfMonths As List(Of String) = New List(Of String)
                    listOfMonths = fnCreateListOfMonths(dateFrom, dateTo)
                    If listOfMonths.Count = 0 Then Return Nothing
                    For Each strBaza As String In listOfMonths
                        ' Each monthly file is opened in turn, and its rows accumulate in the same
                        ' tabelaAlarmCause table.
                        gaccConnectionNastani.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strBaza & ";Jet OLEDB:Database Password=<database-password>"
                        subSetdaNastani("SELECT Vreme , ItemRedBr, Event, Operator, Detail1, OperatorName FROM SystemEvents WHERE " & strFilterEvent & fnAddTimeFilter(dateFrom, dateTo, dateTimeStart, dateTimeEnd, bln2Days))
                        Dim strColumnNames As String = "Vreme"
                        ' Vreme is the column whose DateTime mode is set to UTC before the data
                        ' fill.
                        subReportDatabaseFill_With_UTC_DateTime(tabelaAlarmCause, strColumnNames, gaccdaNastani, Nothing)
                    Next
                Case Else
                    ' A temporary adapter on the shared gsqlConnection carries the query, so the
                    ' single SQL table needs no monthly split.
                    Dim sqldaTemp As New SqlClient.SqlDataAdapter("", gsqlConnection)
                    sqldaTemp.SelectCommand.CommandText = "SELECT Vreme, ItemRedBr, Event, Operator, Detail1, OperatorName FROM SystemEvents WHERE " & strFilterEvent & fnAddTimeFilter(dateFrom, dateTo, dateTimeStart, dateTimeEnd, bln2Days)
                    Dim strColumnNames As String = "Vreme"
                    subReportDatabaseFill_With_UTC_DateTime(tabelaAlarmCause, strColumnNames, Nothing, sqldaTemp)
            End Select
            Return tabelaAlarmCause
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Friend Sub subFillDatasetWith_Events(strLanguage As String)
        On Error Resume Next
        Dim tabelaEventsR As New DataTable
        tabelaEventsR = gdtEvents.Copy
        ' The column for the requested language is renamed to Description. If that column is
        ' absent, On Error Resume Next skips the rename and the table is still added to gdsReport.
        tabelaEventsR.Columns("L" & strLanguage).ColumnName = "Description"
        tabelaEventsR.Columns("Event").ColumnName = "Event"
        gdsReport.Tables.Add(tabelaEventsR)
        tabelaEventsR = Nothing
    End Sub

    Private Sub subReportDatabaseFill_With_UTC_DateTime(ByRef tabelaRep As DataTable, ByRef strDateTimeColumns As String, ByRef adapterAccess As OleDb.OleDbDataAdapter,
                                                        ByRef adapterSQL As SqlClient.SqlDataAdapter)
        Dim strCommandText As String
        Select Case gstrDBType
            Case "Access"
                'Access
                If tabelaRep.Rows.Count = 0 Then
                    strCommandText = adapterAccess.SelectCommand.CommandText
                    ' The ItemRedBr = -1 filter loads only the named columns, so their DateTime
                    ' mode can be set before the real rows arrive.
                    adapterAccess.SelectCommand.CommandText = "SELECT " & strDateTimeColumns & " FROM " & tabelaRep.TableName & " WHERE ItemRedBr = -1"
                    adapterAccess.Fill(tabelaRep)
                    For Each col As DataColumn In tabelaRep.Columns
                        If col.DataType = Type.GetType("System.DateTime") Then
                            col.DateTimeMode = DataSetDateTime.Utc
                        End If
                    Next
                    ' The saved command text is restored, because the following Fill must run the
                    ' caller's actual query.
                    adapterAccess.SelectCommand.CommandText = strCommandText
                End If
            Case Else
                'SQL Server
                strCommandText = adapterSQL.SelectCommand.CommandText
                ' SQL Server primes the schema on every call using a RedBr = 0 filter, then
                ' restores the caller's query.
                adapterSQL.SelectCommand.CommandText = "SELECT " & strDateTimeColumns & " FROM " & tabelaRep.TableName & " WHERE RedBr = 0"
                adapterSQL.Fill(tabelaRep)
                For Each col As DataColumn In tabelaRep.Columns
                    If col.DataType = Type.GetType("System.DateTime") Then
                        col.DateTimeMode = DataSetDateTime.Utc
                    End If
                Next
                adapterSQL.SelectCommand.CommandText = strCommandText
        End Select

        'Filpuvanje so podatoci
        Select Case gstrDBType
            Case "Access"
                ' This Fill adds the remaining columns and appends the rows to whatever the table
                ' already holds.
                adapterAccess.Fill(tabelaRep)
            Case Else
                adapterSQL.Fill(tabelaRep)
        End Select
    End Sub

    Private Function fnGetWeekdaysCount(dateFromS As DateTime, dateToS As DateTime, dayOfWeekX As DayOfWeek) As Integer
        Dim WeekDayCount As Integer
        ' A Do loop checks dateFromS at least once, so a start after the end still yields 0 or 1.
        ' The comparison includes time of day: from 10:00 on day 1 to 00:00 on day 3, day 3 is
        ' excluded.
        Do
            If dateFromS.DayOfWeek = dayOfWeekX Then WeekDayCount += 1
            dateFromS = dateFromS.AddDays(1)
        Loop While dateFromS <= dateToS
        Return WeekDayCount
    End Function

    Private Function fnGetMonFriDaysCount(dateFromS As DateTime, dateToS As DateTime) As Integer
        Dim WeekDayCount As Integer
        Do
            Select Case dateFromS.DayOfWeek
                ' Only Monday to Friday are counted, so a full Monday-to-Sunday range returns 5;
                ' time of day affects the last day as in fnGetWeekdaysCount.
                Case DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday, DayOfWeek.Friday
                    WeekDayCount += 1
            End Select
            dateFromS = dateFromS.AddDays(1)
        Loop While dateFromS <= dateToS
        Return WeekDayCount
    End Function

End Module
