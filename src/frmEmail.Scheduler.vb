' Handles the email-alert settings and the report-scheduler entry on this form. Alert rows in
' ugEnableAlert are written to TA_EMail_Alerts, and the email switch goes to TA_Active_Sts and
' CommonVariable. For scheduling, LoadRepDef fills the report and employee lists, and their
' selection handlers set the form fields Reportid, ReportName and Empid, which the insert reads.
' The caption of cmdaddsch ("Add"/"Save") together with addType decides what a click does. A click
' either opens entry, inserts a new schedule (ADD_SCH), or writes the grid's active flags
' (SCH_UPP, set by any grid cell edit); after a save, LoadScceduler("ALL") reloads the grid.
Partial Public Class frmEmail
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Settings are applied by column position, so the bound data must have at least eight columns,
    ''' and reordering its columns moves each width, hide and read-only setting onto a different
    ''' field. Columns 3, 5 and 7 are hidden, and columns 0 to 6 cannot be edited.
    ''' </summary>
    Private Sub UGproperties1_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UGproperties1.InitializeLayout
        With UGproperties1.DisplayLayout
            .GroupByBox.Hidden = True
            .Bands(0).Columns(0).Width = 80
            .Bands(0).Columns(1).Width = 200
            .Bands(0).Columns(2).Width = 270
            .Bands(0).Columns(4).Width = 120
            .Bands(0).Columns(6).Width = 140
            .Bands(0).Columns(3).Hidden = True
            .Bands(0).Columns(5).Hidden = True
            .Bands(0).Columns(7).Hidden = True
            .AllowCardPrinting = Infragistics.Win.UltraWinGrid.AllowCardPrinting.RootBandOnly
            .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .Override.HeaderAppearance.BackColor = Color.LightBlue
            .Appearance.FontData.SizeInPoints = 10
            .Appearance.FontData.Name = "Vardana"
            .Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
            .Bands(0).Columns(0).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(1).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(2).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(3).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(4).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(5).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(6).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        End With
    End Sub
    ''' <summary>
    ''' Enter first moves to the next cell and then leaves edit mode, so Enter advances through the
    ''' grid without leaving the new cell open for typing.
    ''' </summary>
    Private Sub UGMain1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UGMain1.KeyDown
        If e.KeyCode = Keys.Enter Then
            UGMain1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.NextCell)
            UGMain1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)
        End If
    End Sub
    ''' <summary>
    ''' Writes each alert row's Active checkbox as 'Y' or 'N' and counts the active rows to set the
    ''' select-all box. With 3 rows and 3 active, n = 3 equals the count and chkEventSel is checked;
    ''' with 2 active it is cleared. An empty grid gives 0 = 0, so it is checked. If a query throws,
    ''' rows already written stay written, the error is logged and no success message is shown.
    ''' </summary>
    Private Sub cmdEventSave_Click(sender As System.Object, e As System.EventArgs) Handles cmdEventSave.Click
        Dim n, i As Integer
        Dim AlertStatus As String
        n = 0
        Try
            For i = 0 To ugEnableAlert.Rows.Count - 1

                If ugEnableAlert.Rows(i).Cells("Active").Value = True Then
                    AlertStatus = "Y"
                    n = n + 1
                Else
                    AlertStatus = "N"
                End If
                SQLCONN.ExecuteQry("update TA_EMail_Alerts set TEA_Active_sts ='" & AlertStatus & "' where TEA_Alert_ID=" & ugEnableAlert.Rows(i).Cells("Id").Value & "")
            Next
            If n = ugEnableAlert.Rows.Count Then
                ' chkflag is raised before chkEventSel changes, in both branches alike.
                chkflag = True
                chkEventSel.Checked = True
            Else
                chkflag = True
                chkEventSel.Checked = False
            End If
            MsgBox("Configuration Saved successfully", MsgBoxStyle.Information, Me.Text)
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "cmdEventSave_Click")
        End Try
    End Sub
    ''' <summary>
    ''' The label follows the checkbox. The table is updated only when it already has at least one
    ''' row, since no row is inserted here. CommonVariable is set either way, so with an empty table
    ''' the flag changes in memory only.
    ''' </summary>
    Private Sub chkEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnable.CheckedChanged
        Try
            If chkEnable.CheckState = CheckState.Checked Then
                lblEmail.Enabled = True
            Else
                lblEmail.Enabled = False
            End If

            If SQLCONN.GetValueFromTbl("select count(*) from TA_Active_Sts ") = 0 Then
            Else
                SQLCONN.ExecuteQry("update TA_Active_Sts set TAS_EMAIL_STS=" & chkEnable.CheckState & "")
            End If



            ' CInt of the CheckState enum gives 0 for Unchecked and 1 for Checked.
            CommonVariable.ISEmailEnabled = CInt(chkEnable.CheckState)


        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "chkEnable_CheckedChanged")
        End Try
    End Sub
    ''' <summary>
    ''' Lists only reports with a nonzero Reportid, sorted by menu name, each item holding the id as
    ''' value and the name as text. The list is cleared first so repeated loads don't duplicate
    ''' items.
    ''' </summary>
    Sub LoadReports()
        Dim dtlist As New DataTable
        Dim i As Integer
        cmbReportName.Items.Clear()

        dtlist = SQLCONN.GetDataTable("select menu_name,Reportid  from tbl_wr_menus where Reportid <> 0 order by menu_name")

        For i = 0 To dtlist.Rows.Count - 1
            cmbReportName.Items.Add(New ValueDescriptionPair(dtlist.Rows(i).Item("Reportid"), dtlist.Rows(i).Item("menu_name").ToString))
        Next
        ' No item is preselected, so Reportid stays unset until the user picks a report.
        cmbReportName.SelectedItem = Nothing
    End Sub
    Sub LoadCmbEmployee()
        Dim i As Integer
        Dim dtCmbemp As New DataTable
        cmbEmpName.Items.Clear()
        ' Only employees with REM_ACTIVE 'A' are listed. When PRODUCT_NAME is "DE", the list is
        ' narrowed to non-customer job titles with an id below 5001 at outlet DECompanyId.
        dtCmbemp = SQLCONN.GetDataTable("select REm_emp_id,REM_EMP_USERID from rsm_employee_master WHERE REM_ACTIVE='A'" & IIf(PRODUCT_NAME = "DE", " AND REM_JOBTITLE NOT IN ('CUSTOMER') AND REM_EMP_ID<5001 AND RETAIL_OUTLET_ID=" & DECompanyId & "", ""))


        For i = 0 To dtCmbemp.Rows.Count - 1
            cmbEmpName.Items.Add(New ValueDescriptionPair(dtCmbemp.Rows(i).Item("REm_emp_id"), dtCmbemp.Rows(i).Item("REM_EMP_USERID").ToString))
        Next
        cmbEmpName.SelectedItem = Nothing
        ' LoadRepDef calls this after LoadReports, so the report combo text ends up blank after a
        ' full load.
        cmbReportName.Text = ""
    End Sub


    Private Sub cmdaddsch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        addType = "ADD"
        cmdAdd.Text = "Save"

        UGMain1.DataSource = Nothing
        LoadScceduler("ADD")
        UgScheduler.DisplayLayout.Bands(0).AddNew()
        UgScheduler.Focus()
        UgScheduler.ActiveCell = UgScheduler.Rows(0).Cells(1)
        UgScheduler.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.EnterEditMode, False, False)
        UgScheduler.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode, False, False)

    End Sub
    ''' <summary>
    ''' Any cell edit turns the next Save click into a status update of every grid row instead of an
    ''' insert. The grid is disabled while a new schedule is being entered, so an edit here cannot
    ''' switch an ADD_SCH save into SCH_UPP.
    ''' </summary>
    Private Sub UgScheduler_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UgScheduler.CellChange
        cmdaddsch.Text = "Save"
        addType = "SCH_UPP"
    End Sub
    ''' <summary>
    ''' Column 7 is the only column styled as a button, so the click comes from it. Once the user
    ''' confirms, the schedule and its log rows are deleted by the row's ID. The grid row is then
    ''' removed with Delete(False), which skips the grid's own confirmation because one was already
    ''' asked.
    ''' </summary>
    Private Sub UgScheduler_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UgScheduler.ClickCellButton

        If MsgBox("Are you sure wish to delete?", MsgBoxStyle.Information + MsgBoxStyle.OkCancel) <> MsgBoxResult.Ok Then
            Exit Sub
        Else
            SQLCONN.ExecuteQry("DELETE FROM TA_REP_SCHEDULER WHERE TRS_ID='" & e.Cell.Row.Cells("ID").Value & "'")
            SQLCONN.ExecuteQry("DELETE FROM TA_REP_SCHEDULER_LOG WHERE TRS_AS_ID='" & e.Cell.Row.Cells("ID").Value & "'")
            ' Pending cell edits are committed before the row is removed.
            UgScheduler.UpdateData()
            e.Cell.Row.Delete(False)
        End If
    End Sub

    ''' <summary>
    ''' Column 0 (the ID) is hidden, disabled and sorted ascending. Columns 1 to 5 are read-only,
    ''' column 6 is a hidden checkbox, and column 7 is the delete button handled in ClickCellButton.
    ''' </summary>
    Private Sub UgScheduler_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UgScheduler.InitializeLayout
        With UgScheduler.DisplayLayout
            .GroupByBox.Hidden = True
            .Bands(0).Columns(1).Width = 302
            .Bands(0).Columns(2).Width = 120
            .Bands(0).Columns(3).Width = 90
            .Bands(0).Columns(4).Width = 100
            .Bands(0).Columns(5).Width = 100
            .Bands(0).Columns(6).Width = 100
            .Bands(0).Columns(7).Width = 100
            .Bands(0).Columns(1).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(2).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(3).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(4).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
            .Bands(0).Columns(5).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit

            .Bands(0).Columns(0).Hidden = True
            .Appearance.FontData.SizeInPoints = 10
            .Appearance.FontData.Name = "Vardana"

            .Bands(0).Columns(0).CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled

            .Bands(0).Columns(6).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox

            .Bands(0).Columns(7).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
            .Bands(0).Columns(7).CellAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
            .Bands(0).Columns(6).Hidden = True

            .Bands(0).Columns(0).SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
            .Bands(0).ColumnFilters.ClearAllFilters()
            .Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
            .Override.HeaderAppearance.BackColor = Color.LightBlue
            .Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.Edit
            .Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select

            ' The row count is checked first, so an empty grid does not fail on Rows(0).
            If .Rows.Count <> 0 Then .Rows(0).Height = 26
            .Appearance.TextVAlign = Infragistics.Win.VAlign.Middle

        End With
    End Sub
    Sub REport_Clear()
        Try
            ' Index -1 clears each selection. An exception is ignored so clearing never stops the
            ' caller.
            cmbType.SelectedIndex = -1
            cmbReportName.Text = Nothing
            cmbEmpName.SelectedIndex = -1
            cmbDates.SelectedIndex = -1
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Unchecks every checked day so the next entry starts with an empty day list, and also blanks
    ''' the report name text.
    ''' </summary>
    Public Sub clear_cmbdays()
        Dim i As Integer
        For i = 0 To cmbDays.Items.Count - 1
            If cmbDays.GetItemCheckState(i) = CheckState.Checked Then
                cmbDays.SetItemCheckState(i, CheckState.Unchecked)
            End If
        Next
        cmbReportName.Text = ""
    End Sub
    ''' <summary>
    ''' The caption works as a two-step switch. "Add" opens the entry panel, disables the grid and
    ''' sets ADD_SCH. "Save" validates and stores according to addType, then resets the form to its
    ''' "Add" state.
    ''' </summary>
    Private Sub cmdaddsch_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdaddsch.Click

        Dim iSel, maxVal, scnt As Integer
        Dim ultraGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow
        Dim schId, schStatus As Integer
        Dim schDates, SchTime As String

        Try
            If cmdaddsch.Text = "Add" Then
                btcncl.Visible = True
                Entrypanel.Enabled = True
                UgScheduler.Enabled = False
                addType = "ADD_SCH"
                cmdaddsch.Text = "Save"

                REport_Clear()
                cmbReportName.Focus()
            ElseIf cmdaddsch.Text = "Save" Then
                If addType = "ADD_SCH" Then

                    ' These checks test only the displayed text, while the ids used in the insert
                    ' come from the combos' selection handlers.
                    If cmbReportName.Text = "" Then
                        MsgBox("Please select Report from list!", MsgBoxStyle.Critical, Text)
                        cmbReportName.Focus()
                        Exit Sub

                    ElseIf cmbEmpName.Text = "" Then
                        MsgBox("Please select Employee from the list!", MsgBoxStyle.Critical, Text)
                        cmbEmpName.Focus()
                        Exit Sub
                    ElseIf cmbType.Text = "" Then
                        MsgBox("Please select scheduler type in the list!", MsgBoxStyle.Critical, Text)
                        cmbType.Focus()
                        Exit Sub
                    End If
                    schDates = ""
                    SchTime = ""

                    UgScheduler.Enabled = True

                    ' Checked day names are joined with commas and the trailing comma is cut off;
                    ' for example, Mon and Wed give "Mon,Wed," and then "Mon,Wed". "Weekly"
                    ' matches no branch here, so it is stored with an empty date string, as Daily
                    ' is.
                    If cmbType.Text = "Dates" Or cmbType.Text = "Days" Then
                        For Each iSel In cmbDays.CheckedIndices
                            schDates = schDates & cmbDays.Items(iSel) & ","
                            scnt = scnt + 1
                        Next
                        If scnt = 0 Then
                            MsgBox("Please select the days!", MsgBoxStyle.Critical, Text)
                            cmbDays.Focus()
                            Exit Sub
                        Else
                            ' The days are cleared only after they have been copied into schDates.
                            clear_cmbdays()
                            If schDates <> "" Then schDates = Mid(schDates, 1, Len(schDates) - 1)
                        End If

                    ElseIf cmbType.Text = "Monthly" Then
                        ' The monthly date is stored exactly as shown in cmbDates.
                        schDates = cmbDates.Text

                    ElseIf cmbType.Text = "Daily" Then
                        schDates = ""
                    End If

                    ' The time is stored in 24-hour form, so 2:05 PM becomes "14:05".
                    SchTime = Format(Timepicker.Value, "HH:mm")

                    ' New schedules are always stored with TRS_STATUS 1, meaning active. The new
                    ' schedule's ID is the identity the database gives its row, read in the same
                    ' batch, and its time row is keyed by it.
                    maxVal = SQLCONN.GetValueFromTbl("insert into TA_REP_SCHEDULER(TRS_REPID,TRS_EMPID,TRS_TYPE,TRS_DATE,TRS_TIME,TRS_STATUS,TRS_REPORTNAME,TRS_COMPID) " _
                                        & " values('" & Reportid & "','" & Empid & "','" & Replace(cmbType.Text, "'", "''") & "','" & Replace(schDates, "'", "''") & "','" & SchTime & "','1','" & Replace(ReportName, "'", "''") & "'," & DECompanyId & "); select scope_identity()")
                    ' Deleting before inserting keeps a single time row per schedule ID.
                    SQLCONN.ExecuteQry("delete from  TA_REP_SCH_TIME where TRST_SCH_id='" & maxVal & "'")
                    SQLCONN.ExecuteQry("insert into TA_REP_SCH_TIME (TRST_SCH_id,TRST_Time) values('" & maxVal & "','" & SchTime & "')")
                ElseIf addType = "SCH_UPP" Then

                    ' Every row's status is written, not only the edited ones; a checked "Active
                    ' status" stores 1 and anything else stores 0.
                    For Each ultraGridRow In UgScheduler.Rows
                        If ultraGridRow.Cells("Active status").Value = True Then
                            schStatus = 1
                        Else
                            schStatus = 0
                        End If
                        schId = ultraGridRow.Cells("ID").Value
                        SQLCONN.ExecuteQry("Update TA_REP_SCHEDULER set TRS_STATUS= " & schStatus & " where TRS_ID= " & schId & " ")
                    Next
                End If
                ' Shared by both save modes. If an exception occurs above, this reset is skipped,
                ' the error is logged and the caption stays "Save".
                MsgBox("Report scheduler saved successfully!", MsgBoxStyle.Exclamation, Text)
                cmdaddsch.Text = "Add"
                Entrypanel.Enabled = False
                UgScheduler.Enabled = True
                LoadScceduler("ALL")
                btcncl.Visible = False
                REport_Clear()
            End If

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "cmdaddsch_click")
        End Try
    End Sub
    ''' <summary>
    ''' Weekly and Days show the day checklist, Monthly shows the date combo and its label, and
    ''' Daily hides both. Any other text, including the empty text after REport_Clear, leaves
    ''' visibility as it was.
    ''' </summary>
    Private Sub cmbType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbType.SelectedIndexChanged

        Select Case cmbType.Text
            Case "Weekly"
                cmbDays.Visible = True
                cmbDates.Visible = False
                lblDate.Visible = False
            Case "Monthly"
                cmbDays.Visible = False
                cmbDates.Visible = True
                lblDate.Visible = True
            Case "Daily"
                cmbDays.Visible = False
                cmbDates.Visible = False
                lblDate.Visible = False
            Case "Days"
                cmbDays.Visible = True
                cmbDates.Visible = False
                lblDate.Visible = False

        End Select

    End Sub
    ''' <summary>
    ''' Stores the chosen report's id and name for the insert. A cleared selection (index -1) leaves
    ''' the previous values in place.
    ''' </summary>
    Private Sub cmbReportName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbReportName.SelectedIndexChanged
        If cmbReportName.SelectedIndex >= 0 Then
            Reportid = CType(cmbReportName.SelectedItem, ValueDescriptionPair).Value
            ReportName = cmbReportName.Text
        End If
    End Sub
    ''' <summary>
    ''' Empid is set before the email check. When the check fails, the combo is cleared, so the
    ''' save's empty-employee check blocks saving until a valid employee is picked.
    ''' </summary>
    Private Sub cmbEmpName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbEmpName.SelectedIndexChanged
        Dim email As String
        If cmbEmpName.SelectedIndex >= 0 Then
            Empid = CType(cmbEmpName.SelectedItem, ValueDescriptionPair).Value
            email = SQLCONN.GetValueFromTbl("select rem_email from RSM_EMPLOYEE_MASTER where rem_emp_id=" & Empid).ToString

            If emailaddresscheck(email) = False Then
                MessageBox.Show("This employee does not have a valid email id.")
                cmbEmpName.SelectedIndex = -1
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills the report list first and the employee list second. The second load blanks the report
    ''' combo text.
    ''' </summary>
    Public Sub LoadRepDef()
        LoadReports()
        LoadCmbEmployee()
    End Sub

End Class
