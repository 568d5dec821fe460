''' <summary>
''' Fills frmMain's tree views from the global DataTables: portals with their readers go into the
''' system tree, and access levels, operators and departments go into the users tree. Each routine
''' reads rows sorted by Name and adds one node per row. Each node is keyed by the row's RedBr as
''' text, so later statements can find it again by that key, and each gets a context menu. Every
''' routine runs under On Error Resume Next, so a failing statement is skipped and the fill
''' continues. subReadOperators also sets gintLogin before calling subEnableMenu.
''' </summary>
Module modArray

    Friend Sub subReadPortals()
        On Error Resume Next

        ' The old portal nodes and the list are cleared first, so calling this again rebuilds them
        ' rather than duplicating them.
        frmMain.tvSystem.Nodes("Portals").Nodes.Clear()
        glistPortals.Clear()
        Dim psPortal As stPortal
        For Each drPortal As DataRow In gdtPortals.Select("", "Name")
            psPortal = New stPortal

            psPortal.RedBr = CInt(drPortal("RedBr"))
            ' This text is the node key, so RedBr 5 gives the key "5", which the following
            ' statements use to look the node up.
            psPortal.strRedBr = CStr(psPortal.RedBr)
            psPortal.Name = CStr(drPortal("Name"))
            psPortal.Com = CStr(drPortal("Com"))
            psPortal.Network = CBool(drPortal("Network"))
            psPortal.IP = CStr(drPortal("IP"))
            psPortal.Port = CStr(drPortal("Port"))
            psPortal.ResponseTime = CInt(drPortal("ResponseTime"))
            glistPortals.Add(psPortal)

            With frmMain
                Dim strIcon As String = If(psPortal.Network, "Network", "Serial")
                ' The image key adds "X" to the type name, such as "NetworkX", while the Tag set
                ' below keeps the plain "Network" or "Serial".
                .tvSystem.Nodes("Portals").Nodes.Add(psPortal.strRedBr, psPortal.Name, strIcon & "X", strIcon & "X")
                .tvSystem.Nodes("Portals").Nodes(psPortal.strRedBr).ContextMenuStrip = .cmsPortal
                .tvSystem.Nodes("Portals").Nodes(psPortal.strRedBr).Tag = strIcon
                With .tvSystem.Nodes("Portals").Nodes(psPortal.strRedBr)
                    ' Readers whose Portal column equals this portal's RedBr become its children,
                    ' with image key "Reader" plus Type and Type in the Tag.
                    For Each drReader As DataRow In gdtReaders.Select("Portal = " & psPortal.strRedBr)
                        .Nodes.Add(drReader("RedBr").ToString, drReader("Name").ToString, "Reader" & drReader("Type").ToString, "Reader" & drReader("Type").ToString)
                        .Nodes(drReader("RedBr").ToString).ContextMenuStrip = frmMain.cmsReaderItem
                        .Nodes(drReader("RedBr").ToString).Tag = drReader("Type").ToString
                    Next
                End With
            End With
        Next
        frmMain.tvSystem.ExpandAll()
    End Sub

    Friend Sub subReadAccessLevels()
        On Error Resume Next

        With frmMain
            .tvUsers.Nodes("AccessLevel").ContextMenuStrip = .cmsAccessLevels
            .tvUsers.Nodes("AccessLevel").Text = My.Resources.AccessLevels
            For Each drAL As DataRow In gdtAL.Select("", "Name")
                Select Case CInt(drAL("redBr"))
                    Case 1, 2
                        'Access levels 1 and 2 are not added to the tree
                    Case Else
                        .tvUsers.Nodes("AccessLevel").Nodes.Add(drAL("RedBr").ToString, drAL("Name").ToString, "UserGroup", "UserGroup")
                        .tvUsers.Nodes("AccessLevel").Nodes(drAL("RedBr").ToString).ContextMenuStrip = .cmsAccessLevel
                End Select
            Next
        End With
    End Sub

    Friend Sub subReadOperators()
        On Error Resume Next

        With frmMain
            .tvUsers.Nodes("Operators").ContextMenuStrip = .cmsOperators
            For Each drOperator As DataRow In gdtOperators.Select("", "Name")
                .tvUsers.Nodes("Operators").Nodes.Add(drOperator("RedBr").ToString, CStr(drOperator("Name")), "Operator", "Operator")
                .tvUsers.Nodes("Operators").Nodes(drOperator("RedBr").ToString).ContextMenuStrip = .cmsOperator
                ' This is an exact string match, and a later matching row overwrites an earlier
                ' one. If no row matches, gintLogin keeps its previous value.
                If drOperator("Name").ToString = gstrLoginName Then
                    gintLogin = CInt(drOperator("RedBr"))
                End If
            Next
            ' This runs after the loop, once gintLogin has been set for the current login.
            subEnableMenu()
        End With
    End Sub

    Friend Sub subReadDepartment()
        On Error Resume Next

        With frmMain.tvUsers.Nodes("Departments")
            .ContextMenuStrip = frmMain.cmsDepartments
            For Each drDepartment As DataRow In gdtDepartments.Select("", "Name")
                ' Department 1 shows a resource label instead of its Name and gets no context menu
                ' of its own.
                If CInt(drDepartment("RedBr")) = 1 Then
                    .Nodes.Add(drDepartment("RedBr").ToString, My.Resources.DepartmentGeneral, "Users", "Users")
                Else
                    .Nodes.Add(drDepartment("RedBr").ToString, drDepartment("Name").ToString, "Users", "Users")
                    .Nodes(drDepartment("RedBr").ToString).ContextMenuStrip = frmMain.cmsDepartment
                End If
            Next
        End With
    End Sub

End Module
