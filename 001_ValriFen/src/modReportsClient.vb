' Builds Crystal Reports data and text: it parses a pipe-delimited request, fills the shared
' gdsReport dataset and the title and filter globals, then opens the report form. subSystemReport
' sets gstrReport, gdsReport, gstrReportTitle and gstrRepFilter, while subMakeReport later reads
' those globals to load the .rpt file, fill its text objects and bind the data.
' subFillDatasetWith_Events must run after gdsReport is created, since it adds a table to it.
' Helper functions count weekdays and build year and month WHERE clauses for date-ranged queries.
Imports CrystalDecisions.CrystalReports.Engine

Module modReportsClient
    Friend Function fnAddTimeTitle(ByVal dateStart As Date, ByVal dateEnd As Date, ByVal timeStart As Date, ByVal timeEnd As Date, ByVal blnRepeat As Boolean) As String
        'Filter text
        On Error Resume Next

        ' With repeat on, the times are swapped if needed so the earlier one is printed first, for
        ' example 18:00 and 08:00 give "08:00 - 18:00".
        If blnRepeat = True Then
            If timeStart > timeEnd Then
                Dim tmp As Date
                tmp = timeStart
                timeStart = timeEnd
                timeEnd = tmp
            End If
            fnAddTimeTitle = Format(dateStart, "dd MMMM yyyy") & " - " & Format(dateEnd, "dd MMMM yyyy") & "  " & My.Resources.EachDay & " " & Format(timeStart, "HH:mm") & " - " & Format(timeEnd, "HH:mm")
        Else
            fnAddTimeTitle = Format(dateStart, "dd MMMM yyyy") & " - " & Format(dateEnd, "dd MMMM yyyy")
        End If
    End Function

    Private Sub subShowReport()
        On Error Resume Next
        Dim f As New frmReport
        f.Show()
        ' gdsReport is cleared as soon as Show returns, so the dataset is only reachable through
        ' the global while the form is being shown.
        gdsReport = Nothing
    End Sub

    Private Function fnFilterDenoviVtorMesec(ByVal dateTo As Date) As String
        Dim sFilter As String = ""
        ' Appends ", D1" through ", Dn" where n is the day of dateTo, so a day of 3 gives ", D1,
        ' D2, D3" with a leading comma.
        For i As Integer = 1 To dateTo.Day
            sFilter = sFilter & ", D" & i.ToString
        Next
        Return sFilter
    End Function

    Private Function fnAddSQLFilterPrvMesec(ByVal Q As String, ByVal dateFrom As Date) As String
        ' An empty Q starts a new WHERE clause; otherwise the year and month conditions are joined
        ' to the existing clause with AND.
        If Q.Length = 0 Then
            fnAddSQLFilterPrvMesec = " WHERE Godina = " & dateFrom.Year.ToString & " AND Mesec = " & dateFrom.Month.ToString
        Else
            fnAddSQLFilterPrvMesec = Q & " AND Godina = " & dateFrom.Year.ToString & " AND Mesec = " & dateFrom.Month.ToString
        End If
    End Function

    Private Function fnAddSQLFilterVtorMesec(ByVal Q As String, ByVal dateTo As Date) As String
        If Q.Length = 0 Then
            fnAddSQLFilterVtorMesec = " WHERE Godina = " & dateTo.Year.ToString & " AND Mesec = " & dateTo.Month.ToString
        Else
            fnAddSQLFilterVtorMesec = Q & " AND Godina = " & dateTo.Year.ToString & " AND Mesec = " & dateTo.Month.ToString
        End If
    End Function

    Private Function fnGetWeekdaysCount(ByVal dateFromS As Date, ByVal dateToS As Date, ByVal dayOfWeekX As DayOfWeek) As Integer
        'Iterate through all the days in the given
        'range, determining if it falls on the same
        'day of week as the specified dayOfWeek
        Do
            If dateFromS.DayOfWeek = dayOfWeekX Then fnGetWeekdaysCount += 1
            dateFromS = dateFromS.AddDays(1)
        Loop While dateFromS <= dateToS
    End Function

    Private Function fnGetMonFriDaysCount(ByVal dateFromS As Date, ByVal dateToS As Date) As Integer
        'Iterate through all the days in the given range, determining if it falls on Mon-Fri
        Do
            Select Case dateFromS.DayOfWeek
                Case DayOfWeek.Monday, DayOfWeek.Tuesday, DayOfWeek.Wednesday, DayOfWeek.Thursday, DayOfWeek.Friday
                    fnGetMonFriDaysCount += 1
            End Select
            dateFromS = dateFromS.AddDays(1)
        Loop While dateFromS <= dateToS
    End Function

    Friend Sub subSystemReport(ByVal strReport As String, ByRef dtNastani As DataTable)
        On Error Resume Next
        ' Expects seven fields: event filter, time zone, repeat flag, start time and end time as
        ' M/d/yyyy HH:mm, then start and end dates as M/d/yyyy; with On Error Resume Next, a
        ' missing or unparsable field leaves its variable at the default value and processing
        ' continues.
        Dim strParams As String() = Split(strReport, "|")
        Dim strEventsFilter As String = strParams(0)
        Dim strTimeZone As String = strParams(1)
        Dim blnRepeat As Boolean = CBool(strParams(2))
        Dim timeStart As Date = Date.ParseExact(strParams(3), "M/d/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture)
        Dim timeEnd As Date = Date.ParseExact(strParams(4), "M/d/yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture)
        Dim dateFrom As Date = Date.ParseExact(strParams(5), "M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        Dim dateTo As Date = Date.ParseExact(strParams(6), "M/d/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        gstrRepFilter = ""
        Dim LanguageNumber As String = gstrLanguageNumber    '0 = english, 1=slovenian, etc...

        gstrRecordSelectionFormula = ""
        gdsReport = New DataSet
        gstrReport = "crSystemReport.rpt"

        ' Must follow the New DataSet above, because it adds the event description table to
        ' gdsReport.
        subFillDatasetWith_Events(LanguageNumber)

        dtNastani.TableName = "SystemEvents"
        gdsReport.Tables.Add(dtNastani)

        gstrReportTitle = My.Resources.SystemEvents & vbNewLine & _
        fnAddTimeTitle(dateFrom, dateTo, timeStart, timeEnd, blnRepeat)

        ' A filter of "0" leaves gstrRepFilter empty; otherwise the filter is a ", "-separated
        ' list of event ids.
        If strEventsFilter = "0" Then
            'All Events
        Else
            'InList events filter
            Dim aryValues() As String
            aryValues = Split(strEventsFilter, ", ")
            For Each itm As String In aryValues
                ' Rows.Find looks up by primary key, so the Events1 table needs one; ids with no
                ' matching row are skipped, and the descriptions found are joined with ", ".
                Dim drTmp As DataRow = gdsReport.Tables("Events1").Rows.Find(CInt(itm))
                If Not IsNothing(drTmp) Then
                    If gstrRepFilter.Length = 0 Then
                        gstrRepFilter = drTmp("Description").ToString
                    Else
                        gstrRepFilter = gstrRepFilter & ", " & drTmp("Description").ToString
                    End If
                End If
            Next
        End If
        subShowReport()
    End Sub

    Friend Sub subMakeReport(ByRef rdReport As ReportDocument)
        Dim strTmp As String = My.Application.Info.DirectoryPath & "\Reports\"
        Dim aryValues() As String

        ' Only crKeys.rpt rebuilds its dataset here; other reports use the gdsReport already
        ' prepared, such as by subSystemReport.
        Select Case gstrReport
            Case "crKeys.rpt"
                gdsReport = New DataSet
                Dim dvTmp As New DataView(gdtUsers, "", "", DataViewRowState.CurrentRows)
                gdsReport.Tables.Add(dvTmp.ToTable("Users", False, "Name", "ID", "AccessLevel"))
                dvTmp = New DataView(gdtAL)
                gdsReport.Tables.Add(dvTmp.ToTable("AccessLevels", False, "RedBr", "Name"))
                ' Access level rows with RedBr 1 or 2 get their names replaced with localized
                ' resource texts.
                For Each dr As DataRow In gdsReport.Tables("AccessLevels").Rows
                    If CInt(dr("RedBr")) = 1 Then dr("Name") = My.Resources.ALUnlimited
                    If CInt(dr("RedBr")) = 2 Then dr("Name") = My.Resources.ALNoAccess
                Next
                gstrRecordSelectionFormula = ""
        End Select

        strTmp = strTmp & gstrReport
        rdReport.Load(strTmp)
        ReDim aryValues(31)
        For Each objtmp As CrystalDecisions.CrystalReports.Engine.TextObject In rdReport.ReportDefinition.ReportObjects.OfType(Of CrystalDecisions.CrystalReports.Engine.TextObject)()
            ' Text objects named rep... are filled with the resource string of the same name, so
            ' report labels follow the current resource culture.
            If objtmp.Name Like "rep*" Then
                objtmp.Text = My.Resources.ResourceManager.GetString(objtmp.Name)
            End If
            If objtmp.Name = "txtFilter" Then
                objtmp.Text = gstrRepFilter
            End If
            If objtmp.Name = "txtReportTitle" Then
                objtmp.Text = gstrReportTitle
            End If
            If objtmp.Name Like "Den*" Then
                ' The digits after "Den" minus one give the index into aryValues, whose indexes
                ' run from 0 to 31, so Den1 to Den32 are the names that map; Den5 reads index 4.
                objtmp.Text = aryValues(CInt(Mid(objtmp.Name, 4, objtmp.Name.Length - 3)) - 1)
            End If

        Next
        ' The data source and selection formula are applied after the text objects are set, and
        ' the formula is empty for both reports built here.
        rdReport.SetDataSource(gdsReport)
        rdReport.RecordSelectionFormula = gstrRecordSelectionFormula
    End Sub

    Friend Sub subFillDatasetWith_Events(ByVal strLanguage As String)
        On Error Resume Next
        Dim ds As New DataTable
        ds = gdtEvents.Copy
        ' Renames the language column to Description, so a language number of "1" makes column L1
        ' the text the report shows; the copy leaves gdtEvents itself unchanged.
        ds.Columns("L" & strLanguage).ColumnName = "Description"
        ds.Columns("Event").ColumnName = "Event"
        gdsReport.Tables.Add(ds)
        ds = Nothing
    End Sub

End Module
