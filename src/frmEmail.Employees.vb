Imports System.IO
Imports ErrorHandler.ErrorHandler
Imports Infragistics.Win

Imports System.Data.SqlClient
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTabControl
Imports System.Net.Mime
Imports System.Net.Mail
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports Infragistics.Win.UltraWinEditors

Partial Public Class frmEmail
    Inherits System.Windows.Forms.Form

    Private Sub cmdImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' The dialog lists only .jpg files and opens in the process's current directory.
        ' RestoreDirectory puts that directory back once the dialog closes.
        Dim openFileDialog1 As OpenFileDialog = New OpenFileDialog()
        Try
            openFileDialog1.InitialDirectory = System.Environment.CurrentDirectory
            openFileDialog1.Title = "Open Text File"
            openFileDialog1.Filter = "JPEG files (*.jpg)|*.JPG"
            openFileDialog1.FilterIndex = 1
            openFileDialog1.RestoreDirectory = True

            If openFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

                Dim FileName As String = openFileDialog1.FileName

                Dim MyFile As New FileInfo(FileName)

                ' FileInfo.Name keeps only the last part of the path, so a path ending in
                ' \pics\logo.jpg gives "logo.jpg".
                Dim Strfilename As String = MyFile.Name

            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "cmdImage_click", True, "")
        End Try

    End Sub
    Public Sub LoadEmployee()
        Dim pTable As New DataTable
        Try
            ' Only active employees with IDs below 5001 are listed. The column order (ID, name,
            ' e-mail) matters because the ugEmp handlers read cells 0, 1 and 2 by position.
            pTable = SQLCONN.GetDataTable("SELECT REM_EMP_ID,REM_EMP_USERID AS [Employee Name],REM_EMAIL as [Email address] " &
                                              " FROM RSM_EMPLOYEE_MASTER WHERE REM_ACTIVE='A' AND REM_EMP_ID<5001  ", Nothing)
            ugEmp.DataSource = pTable
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadEmployee", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Builds one row per e-mail type alert for the given employee. Each row's Active flag is True
    ''' when TA_Emp_EMailAlert holds a mapping for this employee and that alert. One count query
    ''' runs per alert, so 10 alerts cost 11 queries. An ID with no mapping rows gives every row
    ''' unticked.
    ''' </summary>
    Public Sub LoadEmailAlert(ByVal id As Integer)
        Dim pTable As New DataTable
        Dim pTable2 = New DataTable

        Dim NewRowEdit As DataRow
        Try
            ' Add columns
            pTable2.Columns.Add("id")
            ' The columns are added without a type, so the DataTable stores them as strings.
            ' Active holds "True" or "False" as text, which later code converts back with CBool or
            ' by comparing it to True.
            pTable2.Columns.Add("Email Alert")
            pTable2.Columns.Add("TAG")
            pTable2.Columns.Add("Active")
            pTable = SQLCONN.GetDataTable("select acd_id,Acd_description as EmailAlert,acd_tag from TA_EMail_Alerts inner join alert_config_dtl" &
                                          " on TEA_alert_id= acd_id where  TEA_Type ='E' order by emailalert", Nothing)

            For i As Integer = 0 To pTable.Rows.Count - 1
                NewRowEdit = pTable2.NewRow
                NewRowEdit(0) = pTable.Rows(i)("acd_id")
                NewRowEdit(1) = pTable.Rows(i)("EmailAlert")
                NewRowEdit(2) = pTable.Rows(i)("acd_tag")
                ' Both IDs are put into the SQL as quoted text. Any non-zero count marks the alert
                ' active, so duplicate mapping rows still give True.
                If SQLCONN.GetValueFromTbl("select count(*) from TA_Emp_EMailAlert where TEE_Emp_id ='" & id & "' and  tee_alert_id='" & NewRowEdit(0) & "'", True, Nothing, 30) <> 0 Then
                    NewRowEdit(3) = True
                Else
                    NewRowEdit(3) = False
                End If
                pTable2.Rows.Add(NewRowEdit)
            Next
            ' Binding the new table raises ugAlert's InitializeLayout, which hides the ID and TAG
            ' columns and turns Active into a checkbox.
            ugAlert.DataSource = pTable2

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadEmailAlert", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Clicking any employee cell makes that row current. Empid and row are form-level state that
    ''' saveEmployeeEmailid, ugEmp_KeyDown and cmdEmpMap_Click read later. The alert grid is unbound
    ''' before the reload, and it stays disabled while the employee's e-mail address fails the
    ''' check.
    ''' </summary>
    Private Sub ugEmp_ClickCell(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.ClickCellEventArgs) Handles ugEmp.ClickCell
        Empid = e.Cell.Row.Cells(0).Value
        row = e.Cell.Row.Index
        ugAlert.DataSource = Nothing

        LoadEmailAlert(e.Cell.Row.Cells(0).Value)

        If Not emailaddresscheck(e.Cell.Row.Cells(2).Value.ToString) Then
            ugAlert.Enabled = False
        Else
            ugAlert.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Column 1 is styled as a button in ugEmp_InitializeLayout, so this runs when the name button
    ''' is clicked. It does the same reload as ClickCell and also warns when the address is invalid.
    ''' The alert grid is enabled first and disabled again only on that warning.
    ''' </summary>
    Private Sub ugEmp_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles ugEmp.ClickCellButton
        Try
            row = e.Cell.Row.Index
            ugAlert.Enabled = True
            Empid = e.Cell.Row.Cells(0).Value
            ugAlert.DataSource = Nothing
            LoadEmailAlert(e.Cell.Row.Cells(0).Value)
            If Not emailaddresscheck(e.Cell.Row.Cells(2).Value.ToString) Then
                MsgBox("Invalid Employee Email Id!, Please correct the Email id first and update the status", MsgBoxStyle.Critical, Me.Text)
                ugAlert.Enabled = False
                Exit Sub
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "ugEmp_ClickCellButton", True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Columns are addressed by position and must follow LoadEmployee's query. Column 0 is the
    ''' hidden ID, 1 the name shown as a button, and 2 the editable e-mail address.
    ''' </summary>
    Private Sub ugEmp_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles ugEmp.InitializeLayout
        With (Me.ugEmp.DisplayLayout)
            .GroupByBox.Hidden = True
            .Bands(0).Columns(1).Width = 150
            .Bands(0).Columns(2).Width = 250
            .Bands(0).Columns(0).Hidden = True
            .Appearance.FontData.Name = "Vardana"
            .Appearance.FontData.SizeInPoints = 10
            .Bands(0).Columns(1).Style = ColumnStyle.Button
            .Bands(0).ColumnFilters.ClearAllFilters()
            .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .Override.HeaderAppearance.BackColor = Color.LightBlue
            .Override.HeaderClickAction = HeaderClickAction.Select
            .Override.SelectTypeRow = SelectType.Single
        End With
    End Sub
    ''' <summary>
    ''' Positions follow LoadEmailAlert's table. ID and TAG are hidden, the description is read-only
    ''' and Active is a checkbox. Only the first row's height is set, and only when rows exist.
    ''' </summary>
    Private Sub ugAlert_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles ugAlert.InitializeLayout

        With (Me.ugAlert.DisplayLayout)
            .GroupByBox.Hidden = True
            .Bands(0).Columns(1).Width = 287
            .Bands(0).Columns(3).Width = 95
            .Bands(0).Columns(0).Hidden = True
            .Bands(0).Columns(2).Hidden = True
            .Appearance.FontData.Name = "Vardana"
            .Appearance.FontData.SizeInPoints = 9
            .Bands(0).Columns(1).CellActivation = Activation.NoEdit
            .Bands(0).Columns(3).Style = ColumnStyle.CheckBox
            .Bands(0).ColumnFilters.ClearAllFilters()
            .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .Override.HeaderAppearance.BackColor = Color.LightBlue
            If .Rows.Count <> 0 Then
                .Rows(0).Height = 26
            End If

            .Appearance.TextVAlign = VAlign.Middle

        End With
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Saving runs in two stages, each with its own error handling. A failure in the first stage is
    ''' logged, and the mapping stage still runs.
    ''' </summary>
    Private Sub cmdEmpMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmpMap.Click
        Dim i As Integer
        Dim J, cnt As Integer
        cnt = 0
        Try
            For J = 0 To ugAlert.Rows.Count - 1

                ' An alert ticked for this employee is turned on. One left unticked keeps its
                ' status, since other employees may still have it.
                If ugAlert.Rows(J).Cells("Active").Value = True Then
                    cnt = cnt + 1
                    SQLCONN.ExecuteQry("update TA_EMail_Alerts set TEA_Active_sts ='Y' where TEA_Alert_ID=" & ugAlert.Rows(J).Cells("Id").Value & "", True, Nothing, 30000)
                End If
            Next
            ' Example: with 4 alert rows all ticked, cnt reaches 4 and the select-all box is
            ' checked. With 3 ticked it is unchecked. With no rows both values are 0, so the box
            ' is checked.
            If cnt = ugAlert.Rows.Count Then
                chkflag = True
                chkEmpSel.Checked = True
            Else
                chkflag = True
                chkEmpSel.Checked = False
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "FrmEmail", "cmdEmpMap_click", False, "")
        End Try

        Try
            ' The e-mail address is validated and saved before the mapping changes. If that fails,
            ' the mapping is left as it was, although the active statuses above have already been
            ' written.
            If Not saveEmployeeEmailid() Then Exit Sub
            ' With Empid 0, the mapping step and its message are skipped.
            If Not Empid = 0 Then
                ' The employee's mapping is replaced as a whole. All rows are deleted, then one
                ' row is inserted per ticked alert, so unticking an alert removes it. A failure
                ' between the delete and the last insert leaves only the rows written so far.
                SQLCONN.ExecuteQry("DELETE FROM TA_Emp_EMailAlert WHERE TEE_Emp_id='" & Empid & "'", True, Nothing, 30000)
                For i = 0 To ugAlert.Rows.Count - 1
                    If CBool(ugAlert.Rows(i).Cells(3).Text) = True Then
                        SQLCONN.ExecuteQry("INSERT INTO TA_EMP_EMAILALERT(TEE_Alert_id,TEE_Emp_id) VALUES('" & ugAlert.Rows(i).Cells(0).Text & "','" & Empid & "')", True, Nothing, 30000)
                    End If
                Next

                ' row is the index stored by the last ugEmp click, so the message names that
                ' employee.
                MsgBox("Employee VS Alert mapping updated" & vbCrLf &
                       "for Employee : " & ugEmp.Rows(row).Cells(1).Text, MsgBoxStyle.Information, Me.Text)
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "cmdEmpMap_Click", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Enter saves the e-mail address of the row stored in row by the last click, which need not be
    ''' the row being edited.
    ''' </summary>
    Private Sub ugEmp_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles ugEmp.KeyDown
        Try

            If e.KeyCode = Keys.Enter Then
                If Not saveEmployeeEmailid() Then Exit Sub
                MsgBox("Email address updated for Employee :" & ugEmp.Rows(row).Cells(1).Text,
                       MsgBoxStyle.Information, Me.Text)
                ugAlert.Enabled = True
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "UGEMP_KeyDown", False, "")

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the current row's e-mail cell is non-empty, passes emailaddresscheck,
    ''' and the update runs without an exception. Every failing path returns False and disables the
    ''' alert grid, so mappings cannot be edited for a bad address.
    ''' </summary>
    Public Function saveEmployeeEmailid() As Boolean
        Try
            saveEmployeeEmailid = True
            If Not ugEmp.Rows(row).Cells(2).Text = "" Then
                If Not emailaddresscheck(ugEmp.Rows(row).Cells(2).Text) Then
                    MsgBox("Invalid Email id for : " & ugEmp.Rows(row).Cells(1).Text & "!", MsgBoxStyle.Critical, Me.Text)
                    ugAlert.Enabled = False
                    saveEmployeeEmailid = False
                    Exit Function
                Else
                    ' Single quotes in the address are doubled so they stay inside the SQL string
                    ' literal. The ID from column 0 goes in unquoted.
                    SQLCONN.ExecuteQry("UPDATE RSM_EMPLOYEE_MASTER SET REM_EMAIL ='" & Replace(ugEmp.Rows(row).Cells(2).Text, "'", "''") & "' WHERE REM_EMP_ID=" & ugEmp.Rows(row).Cells(0).Text & "", True, Nothing, 30000)
                    ugAlert.Enabled = True
                End If
            Else
                MsgBox("Invalid Email Id in Row: " & ugEmp.Rows(row).Cells(1).Text & "!", MsgBoxStyle.Critical, Me.Text)
                saveEmployeeEmailid = False
                ugAlert.Enabled = False
                Exit Function
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "saveEmployeeEmailid", True, "")
            saveEmployeeEmailid = False
        End Try
    End Function
    ''' <summary>
    ''' Leaves add mode. The button caption and addType go back to their idle values, and UGMain1 is
    ''' unbound before LoadAccounts is called with "ALL".
    ''' </summary>
    Public Sub ClearSts_MailAddress()
        Try
            cmdAdd.Text = "Add"
            addType = ""
            Me.UGMain1.DataSource = Nothing
            Call LoadAccounts("ALL")
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "ClearSts_MailAddress", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Every tab after the first needs CheckEmail to pass; otherwise the first tab is selected
    ''' again. The loading below still uses e.Tab, the tab that raised this event.
    ''' </summary>
    Private Sub Email_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles Email.SelectedTabChanged
        Try
            cmdcncl.Visible = False
            If e.Tab.Index > 0 Then

                If CheckEmail() = False Then
                    Me.Email.SelectedTab = Me.Email.Tabs(0)
                    Me.Email.Tabs(Email.SelectedTab.Index).Enabled = True
                End If
            End If
            ' A pending add is dropped on any tab change, and addType is then reset so the next
            ' tab starts idle.
            If addType = "ADD" Then
                ClearSts_MailAddress()
            End If
            addType = ""
            If e.Tab.Index = 1 Then
                LoadAlert()
            ElseIf e.Tab.Index = 2 Then
                LoadEmployee()
                ' The first employee's alerts are shown on entry. With no employees,
                ' LoadEmailAlert(0) still builds the alert grid's columns.
                If ugEmp.Rows.Count <> 0 Then
                    Empid = ugEmp.Rows(0).Cells(0).Text
                    LoadEmailAlert(Empid)
                Else
                    LoadEmailAlert(0)
                End If
            ElseIf e.Tab.Index = 3 Then
                LoadEmailAlerts()
                LoadTagsAndTemplate(ItemSelected)
                ' isnull makes the query return an empty string rather than NULL when no signature
                ' is stored.
                RTsign.Text = SQLCONN.GetValueFromTbl("select isnull(TAS_EMAIL_Sign,'') from TA_Active_Sts", True, Nothing, 30)
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "mail config", "TabC_SelectedTabChanged", False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Same guard as Email_SelectedTabChanged, except that tabs after index 1 need CheckEmail, and
    ''' a failure returns to tab 1.
    ''' </summary>
    Private Sub TabC_SelectedTabChanged(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTabControl.SelectedTabChangedEventArgs) Handles TabC.SelectedTabChanged
        Try
            cmdcncl.Visible = False
            If e.Tab.Index > 1 Then

                If CheckEmail() = False Then
                    Me.TabC.SelectedTab = Me.TabC.Tabs(1)
                    Me.TabC.Tabs(TabC.SelectedTab.Index).Enabled = True
                End If
            End If
            If addType = "ADD" Then
                ClearSts_MailAddress()
            End If
            addType = ""

            If e.Tab.Index = 1 Then
                LoadAccounts("ALL")
                LoadDomain(0)
            ElseIf e.Tab.Index = 2 Then

                ' Entering the scheduler tab resets it to browse mode. The grid is visible and
                ' enabled, the entry panel is locked, the mail editor is hidden, and the add
                ' button reads "Add". This is the state cmdaddsch_Click_1 expects before its "Add"
                ' step.
                addType = ""
                Me.UgScheduler.Visible = True
                RTMail.Visible = False
                lblMailContent.Text = "Customize Mail content"
                cmdaddsch.Enabled = True
                btcncl.Visible = False
                cmdaddsch.Text = "Add"
                UgScheduler.Enabled = True
                Entrypanel.Enabled = False

                LoadRepDef()
                LoadScceduler("ALL")

                ' The company combo and its label are shown only for the DE product, where
                ' LoadDECompany fills the combo.
                If PRODUCT_NAME = "DE" Then
                    cmbCompName.Visible = True
                    lblcompany.Visible = True
                    LoadDECompany()
                Else
                    cmbCompName.Visible = False
                    lblcompany.Visible = False
                End If
                RTMail.Visible = False

                ' DoEvents lets pending paint and input messages run before the handler returns.
                Application.DoEvents()
            ElseIf e.Tab.Index = 0 Then
                LoadSMSSettings()
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "TabC_SelectedTabChanged", True, "")
        End Try
    End Sub


    Private Sub cmdEmpClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEmpClose.Click
        Me.Close()

    End Sub
    ''' <summary>
    ''' Columns are addressed by position. Columns 0 and 2 are hidden, 1 is read-only and 3 is a
    ''' checkbox, and a filter row sits above the rows.
    ''' </summary>
    Private Sub ugEnableAlert_InitializeLayout(sender As Object, e As InitializeLayoutEventArgs) Handles ugEnableAlert.InitializeLayout
        With (Me.ugEnableAlert.DisplayLayout)
            .GroupByBox.Hidden = True
            .Bands(0).Columns(1).Width = 600
            .Bands(0).Columns(3).Width = 100
            .Bands(0).Columns(0).Hidden = True
            .Bands(0).Columns(2).Hidden = True
            .Appearance.FontData.Name = "Vardana"
            .Appearance.FontData.SizeInPoints = 10
            .Bands(0).Columns(1).CellActivation = Activation.NoEdit
            .Bands(0).Columns(3).Style = ColumnStyle.CheckBox
            .Bands(0).ColumnFilters.ClearAllFilters()

            .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .Override.HeaderAppearance.BackColor = Color.LightBlue

            If .Rows.Count <> 0 Then
                .Rows(0).Height = 26
            End If

            .Appearance.TextVAlign = VAlign.Middle
            .Override.HeaderAppearance.BackColor = Color.LightBlue
            e.Layout.Override.FilterUIType = FilterUIType.FilterRow
            e.Layout.Override.FilterOperandDropDownItems = CType(64, FilterOperandDropDownItems)

        End With
    End Sub

    Private Sub cmdSchClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSchClose.Click
        Me.Close()

    End Sub
    Private Sub cmdEventClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEventClose.Click
        Me.Close()

    End Sub
    ''' <summary>
    ''' Moves to the next tab unless the last one is selected. A pending add is cleared first. The
    ''' tab change handler then runs its e-mail check, which may send the user back.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        If addType = "ADD" Then
            ClearSts_MailAddress()
        End If
        If Me.Email.SelectedTab.Index < Me.Email.Tabs.Count - 1 Then
            Me.Email.SelectedTab = Me.Email.Tabs(Me.Email.SelectedTab.Index + 1)
            Me.Email.Tabs(Email.SelectedTab.Index).Enabled = True

        End If
    End Sub

    Private Sub cmdNextt_Click(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' Same tab step as Button1_Click, without clearing a pending add.
    ''' </summary>
    Private Sub cmdNext_Map_Click(sender As Object, e As EventArgs)
        If Me.Email.SelectedTab.Index < Me.Email.Tabs.Count - 1 Then
            Me.Email.SelectedTab = Me.Email.Tabs(Me.Email.SelectedTab.Index + 1)
            Me.Email.Tabs(Email.SelectedTab.Index).Enabled = True

        End If
    End Sub

    ''' <summary>
    ''' A change in column 4 sets Active to "False" in every other row. Example: with 3 rows, a
    ''' change in row 1 clears rows 0 and 2. Any cell change also switches the add button caption to
    ''' "Save".
    ''' </summary>
    Private Sub UGMain1_CellChange1(sender As Object, e As CellEventArgs) Handles UGMain1.CellChange
        If e.Cell.Column.Index = 4 Then
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow

            Dim enumerator As Infragistics.Win.UltraWinGrid.RowEnumerator
            enumerator = UGMain1.Rows.GetEnumerator()
            While enumerator.MoveNext()
                row = enumerator.Current
                If e.Cell.Row.Index <> row.Index Then
                    row.Cells("Active").Value = "False"
                End If
            End While
        End If

        cmdAdd.Text = "Save"
    End Sub

    Private Sub UGMain1_ClickCell1(sender As Object, e As ClickCellEventArgs) Handles UGMain1.ClickCell
        ' The clicked account's domain, from column 5, is loaded only when no add is in progress.
        If addType = "" Then
            LoadDomain(e.Cell.Row.Cells(5).Value)
        End If
    End Sub

    Private Sub UGMain1_InitializeLayout(sender As Object, e As InitializeLayoutEventArgs) Handles UGMain1.InitializeLayout
        ' sendConfig runs each time the grid raises InitializeLayout, which happens when a data
        ' source is bound.
        sendConfig()
    End Sub

End Class
