Module modFormControls

    Friend Enum enumFormInitializeOptions
        Boje = 0 'a form: its texts and the title colour
        Language = 7 'a form's components (context menus): their texts
    End Enum

    ''' <summary>
    ''' Localises what objTarget holds from the resource strings named form_control_Property (Text, ToolTipText,
    ''' HeaderText), e.g. frmMain_tsmiExport_Text; the form's own title is form_Text. Only the names that exist
    ''' are used, so everything else keeps its designer text. With Boje the group titles also take gcolorTitle.
    ''' </summary>
    Friend Sub subResourcesInitialization(ByVal objTarget As Object, ByVal intMode As Integer, ByVal strFormName As String)
        If IsNothing(objTarget) Then Exit Sub
        Dim rm As Resources.ResourceManager = My.Resources.ResourceManager
        If TypeOf objTarget Is Form Then
            Dim strText As String = rm.GetString(strFormName & "_Text")
            If Not IsNothing(strText) Then CType(objTarget, Form).Text = strText
        End If
        If TypeOf objTarget Is Control Then
            subLocaliseControl(CType(objTarget, Control), intMode, strFormName, rm, TypeOf objTarget Is Form)
        ElseIf TypeOf objTarget Is ComponentModel.IContainer Then
            For Each objComponent As ComponentModel.IComponent In CType(objTarget, ComponentModel.IContainer).Components
                If TypeOf objComponent Is ToolStrip Then subLocaliseItems(CType(objComponent, ToolStrip).Items, strFormName, rm)
            Next
        End If
    End Sub

    Private Sub subLocaliseControl(ByVal ctl As Control, ByVal intMode As Integer, ByVal strFormName As String, ByVal rm As Resources.ResourceManager, ByVal blnIsForm As Boolean)
        Dim strText As String
        If Not blnIsForm Then
            strText = rm.GetString(strFormName & "_" & ctl.Name & "_Text")
            If Not IsNothing(strText) Then ctl.Text = strText
            If intMode = enumFormInitializeOptions.Boje AndAlso TypeOf ctl Is GroupBox AndAlso gcolorTitle.A > 0 Then ctl.ForeColor = gcolorTitle
        End If
        If TypeOf ctl Is ToolStrip Then subLocaliseItems(CType(ctl, ToolStrip).Items, strFormName, rm)
        ' Mono's New ContextMenuStrip(components) leaves it out of components: it is reached through its control
        If Not IsNothing(ctl.ContextMenuStrip) Then subLocaliseItems(ctl.ContextMenuStrip.Items, strFormName, rm)
        If TypeOf ctl Is DataGridView Then
            For Each col As DataGridViewColumn In CType(ctl, DataGridView).Columns
                strText = rm.GetString(strFormName & "_" & col.Name & "_HeaderText")
                If Not IsNothing(strText) Then col.HeaderText = strText
            Next
        End If
        For Each ctlChild As Control In ctl.Controls
            subLocaliseControl(ctlChild, intMode, strFormName, rm, False)
        Next
    End Sub

    Private Sub subLocaliseItems(ByVal items As ToolStripItemCollection, ByVal strFormName As String, ByVal rm As Resources.ResourceManager)
        Dim strText As String
        For Each item As ToolStripItem In items
            strText = rm.GetString(strFormName & "_" & item.Name & "_Text")
            If Not IsNothing(strText) Then item.Text = strText
            strText = rm.GetString(strFormName & "_" & item.Name & "_ToolTipText")
            If Not IsNothing(strText) Then item.ToolTipText = strText
            If TypeOf item Is ToolStripDropDownItem Then subLocaliseItems(CType(item, ToolStripDropDownItem).DropDownItems, strFormName, rm)
        Next
    End Sub

    ''' <summary>
    ''' Menus by the logged-in operator (gintLogin): nothing that needs the server without a login; the server's
    ''' administration (system parameters, restart, backup, operators) only for operator 1, the administrator.
    ''' </summary>
    Friend Sub subEnableMenu()
        Dim blnLogged As Boolean = gintLogin > 0
        Dim blnAdmin As Boolean = gintLogin = 1
        With frmMain
            .tsmiWiegand.Enabled = blnLogged
            .tsmiImportExport.Enabled = blnLogged
            .tsmiPendingUpdates.Enabled = blnLogged
            .tsmiBiometry.Enabled = blnLogged
            .tsmiSystem_Parameters.Enabled = blnAdmin
            .tsmiRestartServer.Enabled = blnAdmin
            .tsmiBackup.Enabled = blnAdmin
            .tsmiOperatorsAdd.Enabled = blnAdmin
            .tsmiDeleteOperator.Enabled = blnAdmin
        End With
    End Sub

End Module
