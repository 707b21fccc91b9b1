' Manages scheduled report e-mail and SMS alert settings. It fills grids from hand-built tables
' and database queries, writes toggles and mail content straight to the settings table, and keeps
' some tabs locked until a sender account is registered. Choosing a company drives most of the
' data flow: the selection sets DECompanyId and then reloads the scheduler grid and the employee
' list. The SMS grid's button column chooses its action by row index, so the row order built in
' LoadSMSSettings must match the index checks in the click handler. Several handlers read and
' write shared state such as chkflag, DECompanyId and CommonVariable.Emailcontent.
Imports System.Net.Mail
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Infragistics.Win.UltraWinGrid
Partial Public Class frmEmail
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cancel button that is visible only while mail content is being edited or a schedule entry is
    ''' open. Clicking it returns the form to the plain scheduler view.
    ''' </summary>
    Friend WithEvents btcncl As System.Windows.Forms.Button

    Dim ReportName As String
    ''' <summary>
    ''' Builds a fixed five-row action table in memory. Each row's Id runs from 0 to 4 and equals
    ''' the row index that UGSMS_ClickCellButton tests, so inserting or reordering rows changes
    ''' which routine each button runs. The Active text becomes the button caption once column 1 is
    ''' styled as a button. Failures are logged and not rethrown.
    ''' </summary>
    Public Sub LoadSMSSettings()
        Dim DTSMS As Object
        Dim DRSMS As DataRow
        DTSMS = New DataTable()
        Try
            DTSMS.Columns.Add("Configurations")
            DTSMS.Columns.Add("Active")
            DTSMS.Columns.Add("Id")
            DRSMS = DTSMS.NewRow()
            DRSMS(0) = "EvveVo Alert SMS Configurations"
            DRSMS(1) = "Download Now"
            DRSMS(2) = "0"
            DTSMS.Rows.Add(DRSMS)
            DRSMS = DTSMS.NewRow()
            DRSMS(0) = "EvveVo Alert Scheduler SMS Configurations"
            DRSMS(1) = "Download Now"
            DRSMS(2) = "1"
            DTSMS.Rows.Add(DRSMS)
            DRSMS = DTSMS.NewRow()
            DRSMS(0) = "FULL POS Masters data upload "
            DRSMS(1) = "Upload data"
            DRSMS(2) = "2"
            DTSMS.Rows.Add(DRSMS)
            DRSMS = DTSMS.NewRow()
            DRSMS(0) = "Periodic POS Masters data upload "
            DRSMS(1) = "Upload data"
            DRSMS(2) = "3"
            DTSMS.Rows.Add(DRSMS)
            DRSMS = DTSMS.NewRow()
            DRSMS(0) = "SMS package validity details"
            DRSMS(1) = "View"
            DRSMS(2) = "4"
            DTSMS.Rows.Add(DRSMS)
            ' Binding raises UGSMS_InitializeLayout, which hides the Id column and turns column 1
            ' into buttons.
            UGSMS.DataSource = DTSMS
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadSMSSettings", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Fills the company combo with ValueDescriptionPair items, using cmpcode as the Value and
    ''' cname as the text shown. The combo is cleared first, so calling this again does not
    ''' duplicate entries. After the clear no item is selected, so setting index 0 raises
    ''' SelectedIndexChanged, which loads the scheduler for the first company. An empty result
    ''' leaves nothing selected, and the scheduler is then not loaded.
    ''' </summary>
    Public Sub LoadDECompany()
        Dim DtDecomp As DataTable
        Dim DtRowDEcomp As Integer
        Try
            DtDecomp = New DataTable
            DtDecomp = SQLCONN.GetDataTable("select cmpcode,cname from companymast", Nothing)
            cmbCompName.Items.Clear()
            For DtRowDEcomp = 0 To DtDecomp.Rows.Count - 1
                cmbCompName.Items.Add(New ValueDescriptionPair(DtDecomp.Rows(DtRowDEcomp).Item("cmpcode"), DtDecomp.Rows(DtRowDEcomp).Item("cname").ToString))
            Next
            If cmbCompName.Items.Count <> 0 Then
                cmbCompName.SelectedIndex = 0
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadDECompany", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the scheduler grid from TA_REP_SCHEDULER for the company in DECompanyId. It joins
    ''' the report menu and employee tables and keeps only active employees with an id below 5001 on
    ''' enabled screens.
    ''' </summary>
    Public Sub LoadScceduler(TYPE As String)
        Dim dt As New DataTable()
        Dim drsch As DataRow
        dt = New DataTable()
        Dim dtRep As New DataTable
        Dim DtCount As Integer
        Dim COND As String
        Try
            If TYPE = "ALL" Then
                COND = ""
            ElseIf TYPE = "ADD" Then
                COND = " where TRS_ID = 0"
            End If
            dt.Columns.Add("ID")
            dt.Columns.Add("ReportName")
            dt.Columns.Add("Employee")
            dt.Columns.Add("Type")
            dt.Columns.Add("Dates")
            dt.Columns.Add("Time")
            dt.Columns.Add("Active status")
            dt.Columns.Add("Delete")
            ' The two IIf pieces change the query by product. For "DE" the result reads "...on
            ' TRS_EMPID = rem_emp_id and Retail_Outlet_Id = TRS_COMPID  where
            ' REM_EMP_ID<5001...", so the outlet test joins the ON clause. For any other product
            ' it reads "...rem_emp_id  where RSM_MENU_INTERNALID Like 'rep%' and rsm_menu_type='D'
            ' and  REM_EMP_ID<5001...".
            dtRep = SQLCONN.GetDataTable("select TRS_ID,RSM_MENU_NAME,REM_EMP_USERID,TRS_TYPE,TRS_DATE,TRS_TIME,TRS_STATUS from TA_REP_SCHEDULER inner join rsm_menu_master on TRS_REPID= cast(RSM_MENU_CODE_NAME as int) inner join rsm_employee_master on TRS_EMPID = rem_emp_id " & IIf(PRODUCT_NAME = "DE", "and Retail_Outlet_Id = TRS_COMPID ", "") & " where " & IIf(PRODUCT_NAME <> "DE", "RSM_MENU_INTERNALID Like 'rep%' and rsm_menu_type='D' and ", "") & " REM_EMP_ID<5001  and  " & "rsm_screen_enabled=1 And REM_ACTIVE='A' AND  TRS_COMPID='" & DECompanyId & "' order by TRS_ID ", Nothing)
            For DtCount = 0 To dtRep.Rows.Count - 1
                drsch = dt.NewRow()
                drsch(0) = dtRep.Rows(DtCount).Item("TRS_ID")
                drsch(1) = dtRep.Rows(DtCount).Item("RSM_MENU_NAME")
                drsch(2) = dtRep.Rows(DtCount).Item("REM_EMP_USERID")
                drsch(3) = dtRep.Rows(DtCount).Item("TRS_TYPE")
                drsch(4) = dtRep.Rows(DtCount).Item("TRS_DATE")
                drsch(5) = dtRep.Rows(DtCount).Item("TRS_TIME")
                ' A status of 1 becomes True and any other value becomes False, so the Active
                ' status column holds a Boolean.
                If dtRep.Rows(DtCount).Item("TRS_STATUS") = 1 Then
                    drsch(6) = True
                Else
                    drsch(6) = False
                End If
                drsch(7) = "Delete"
                dt.Rows.Add(drsch)
            Next
            UgScheduler.DataSource = dt
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadScceduler", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Runs the action for the clicked row by index. Rows 0 and 1 download settings with the codes
    ''' "C" and "S", rows 2 and 3 upload masters in FULL or PERIODIC mode, and row 4 fetches SMS
    ''' expiry. The grey text marks work in progress. Only row 0 also swaps its caption to
    ''' "Downloading..." and back.
    ''' </summary>
    Private Sub UGSMS_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UGSMS.ClickCellButton
        Try
            If e.Cell.Row.Index = 0 Then
                UGSMS.Rows(e.Cell.Row.Index).Cells(1).Value = "Downloading..."
                e.Cell.Appearance.ForeColor = Color.Gray
                ' The call that follows blocks the UI thread, so DoEvents first lets the grid
                ' repaint the grey text and the new caption.
                Application.DoEvents()
                clsprs.downloadsetting(CustId, False, "C", False, Nothing, True)
                UGSMS.Rows(e.Cell.Row.Index).Cells(1).Value = "Download Now"
                e.Cell.Appearance.ForeColor = Color.Black
            ElseIf e.Cell.Row.Index = 1 Then
                e.Cell.Appearance.ForeColor = Color.Gray
                Application.DoEvents()
                clsprs.downloadsetting(CustId, False, "S", False, Nothing, True)
                e.Cell.Appearance.ForeColor = Color.Black
            ElseIf e.Cell.Row.Index = 2 Then
                e.Cell.Appearance.ForeColor = Color.Gray
                Application.DoEvents()
                clsprs.UploadMasters("FULL", True)
                e.Cell.Appearance.ForeColor = Color.Black
            ElseIf e.Cell.Row.Index = 3 Then
                e.Cell.Appearance.ForeColor = Color.Gray
                Application.DoEvents()
                clsprs.UploadMasters("PERIODIC", True)
                e.Cell.Appearance.ForeColor = Color.Black
            ElseIf e.Cell.Row.Index = 4 Then
                e.Cell.Appearance.ForeColor = Color.Gray
                Application.DoEvents()
                clsprs.getSMSExpiry()
                e.Cell.Appearance.ForeColor = Color.Black
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "UGSMS_ClickCellButton", True, "")
        End Try

    End Sub
    ''' <summary>
    ''' Styles the SMS grid. Column 0 is disabled so descriptions cannot be edited, column 1 is
    ''' rendered as buttons, and the Id column is hidden.
    ''' </summary>
    Private Sub UGSMS_InitializeLayout(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UGSMS.InitializeLayout
        Dim Layout As Infragistics.Win.UltraWinGrid.UltraGridLayout
        Layout = UGSMS.DisplayLayout

        Layout.GroupByBox.Hidden = True
        Layout.Bands(0).Columns(0).Width = 600
        Layout.Bands(0).Columns(1).Width = 205
        Layout.Bands(0).Columns(2).Hidden = True
        Layout.AllowCardPrinting = Infragistics.Win.UltraWinGrid.AllowCardPrinting.RootBandOnly
        Layout.Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        Layout.Override.HeaderAppearance.BackColor = Color.LightBlue
        Layout.Appearance.FontData.SizeInPoints = 10
        Layout.Appearance.FontData.Name = "Vardana"
        Layout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
        Layout.Bands(0).Columns(0).CellActivation = Infragistics.Win.UltraWinGrid.Activation.Disabled
        Layout.Bands(0).Columns(1).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
        Layout.Bands(0).Columns(1).CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        Layout.Bands(0).Columns(0).CellAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
        Layout.Bands(0).Columns(1).CellAppearance.TextVAlign = Infragistics.Win.VAlign.Middle
        Layout.Bands(0).Columns(1).CellAppearance.BackColor = Color.LightGreen
        ' Rows can be empty when the layout is initialised, so only the first row's height is set
        ' and only when it exists.
        If Layout.Rows.Count <> 0 Then
            Layout.Rows(0).Height = 35
        End If
        Layout = Nothing
    End Sub
    ''' <summary>
    ''' A two-state toggle keyed on the link's exact text, which must match the strings set here and
    ''' in btcncl_Click. The first click swaps the scheduler grid for the editor, loaded with the
    ''' cached content. The second click saves the text, updates the cache and restores the grid.
    ''' </summary>
    Private Sub lblMailContent_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMailContent.LinkClicked
        Try
            If lblMailContent.Text = "Customize Mail content" Then
                UgScheduler.Visible = False
                RTMail.Visible = True
                lblMailContent.Text = "Save the Changes"
                RTMail.Text = CommonVariable.Emailcontent
                cmdaddsch.Enabled = False
                btcncl.Visible = True
            ElseIf lblMailContent.Text = "Save the Changes" Then
                UgScheduler.Visible = True
                RTMail.Visible = False
                lblMailContent.Text = "Customize Mail content"
                ' Single quotes are doubled so the text stays one SQL literal; for example, Don't
                ' becomes Don''t. The statement has no WHERE clause, so every row of TA_ACTIVE_STS
                ' receives the content.
                SQLCONN.ExecuteQry("Update TA_ACTIVE_STS set TAS_REP_MAIL_CONTENT ='" & Replace(RTMail.Text, "'", "''") & "'", True, Nothing, 30000)
                CommonVariable.Emailcontent = RTMail.Text
                cmdaddsch.Enabled = True
                btcncl.Visible = False
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "lblMailContent_LinkClicked", True, "")
        End Try
    End Sub
    Private Sub cmdDomin_Click(sender As System.Object, e As System.EventArgs) Handles cmdDomin.Click
        frmDomain.Show()
    End Sub
    ''' <summary>
    ''' Mid drops the first character of the company code before converting it; for example, "C12"
    ''' becomes "12" and then 12. DECompanyId must be set before the two reloads because both read
    ''' it.
    ''' </summary>
    Private Sub cmbCompName_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbCompName.SelectedIndexChanged
        DECompanyId = CInt(Mid(CStr(CType(cmbCompName.SelectedItem, ValueDescriptionPair).Value), 2))
        LoadScceduler("ALL")
        LoadCmbEmployee()
    End Sub
    ''' <summary>
    ''' Tabs after index 1 need a registered sender account. If CheckEmail fails, the selection is
    ''' pushed back to tab 1.
    ''' </summary>
    Private Sub TabC_SelectedTabChanging(sender As Object, e As Infragistics.Win.UltraWinTabControl.SelectedTabChangingEventArgs) Handles TabC.SelectedTabChanging
        If e.Tab.Index > 1 Then
            If CheckEmail() = False Then
                MsgBox("Please Register sender email account details in ""Sender Detail"" tab and Try the same", MsgBoxStyle.Critical, Text)
                TabC.SelectedTab = TabC.Tabs(1)
                TabC.Tabs(TabC.SelectedTab.Index).Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' On this tab control, every tab after the first needs a sender account. If CheckEmail fails,
    ''' the user is returned to tab 0.
    ''' </summary>
    Private Sub Email_SelectedTabChanging(sender As Object, e As Infragistics.Win.UltraWinTabControl.SelectedTabChangingEventArgs) Handles Email.SelectedTabChanging
        If e.Tab.Index > 0 Then
            If CheckEmail() = False Then
                MsgBox("Please Register sender email account details in ""Sender Detail"" tab and Try the same", MsgBoxStyle.Critical, Text)
                Email.SelectedTab = Email.Tabs(0)
                Email.Tabs(Email.SelectedTab.Index).Enabled = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' The CheckState is stored as an integer: 0 for Unchecked, 1 for Checked, 2 for Indeterminate.
    ''' The same value is copied into ISSMSEnabled so running code sees the change without a reload.
    ''' Only the Checked state enables the label.
    ''' </summary>
    Private Sub chkSMS_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSMS.CheckedChanged
        Try
            If chkSMS.CheckState = CheckState.Checked Then
                lblSMS.Enabled = True
            Else
                lblSMS.Enabled = False
            End If
            ' No WHERE clause, so every row of TA_Active_Sts is updated.
            SQLCONN.ExecuteQry("update TA_Active_Sts set TAS_SMS_STS=" & CInt(chkSMS.CheckState) & "", True, Nothing, 30000)
            ISSMSEnabled = CInt(chkSMS.CheckState)
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "chkSMS_CheckedChanged", True, "")
        End Try
    End Sub
    ''' <summary>
    ''' Sets or clears Active on every alert row to follow the checkbox. While chkflag is True the
    ''' bulk update is skipped. The flag is cleared on every call, so it suppresses only one change.
    ''' </summary>
    Private Sub chkEventSel_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEventSel.CheckedChanged
        If chkflag = False Then
            If chkEventSel.Checked = True Then
                For Each dr As UltraGridRow In ugEnableAlert.Rows
                    dr.Cells("Active").Value = True
                Next
            Else
                For Each dr As UltraGridRow In ugEnableAlert.Rows
                    dr.Cells("Active").Value = False
                Next
            End If
        End If
        chkflag = False
    End Sub
    ''' <summary>
    ''' Same pattern as chkEventSel_CheckedChanged, applied to the ugAlert rows.
    ''' </summary>
    Private Sub chkEmpSel_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkEmpSel.CheckedChanged
        If chkflag = False Then
            If chkEmpSel.Checked = True Then
                For Each dr As UltraGridRow In ugAlert.Rows
                    dr.Cells("Active").Value = True
                Next
            Else
                For Each dr As UltraGridRow In ugAlert.Rows
                    dr.Cells("Active").Value = False
                Next
            End If
        End If
        chkflag = False
    End Sub
    ''' <summary>
    ''' Sends a test mail only when exactly one active sender row exists; zero rows or two or more
    ''' both stop with the message. The prompt is pre-filled with the first active employee e-mail
    ''' in sort order.
    ''' </summary>
    Private Sub cmdTestMail_Click(sender As System.Object, e As System.EventArgs) Handles cmdTestMail.Click
        Try
            If SQLCONN.GetValueFromTbl("select count(1) from TA_MAIL_SETTINGS where TA_isactive = 1", True, Nothing, 30) <> 1 Then
                MsgBox("Email sender details are not configured. Kindly configure the email id in sender details before proceeding.")
                Exit Sub
            End If
            Dim strTestMail As String = SQLCONN.GetValueFromTbl(" SELECT top 1 REM_EMAIL as [Email address] FROM RSM_EMPLOYEE_MASTER " & "WHERE REM_ACTIVE='A' AND REM_EMP_ID<5001  order by 1", True, Nothing, 30)
            ' TopMost is turned off so the InputBox is not hidden behind this form, and it is
            ' turned back on afterwards.
            TopMost = False
            strTestMail = InputBox("Enter Email address for sending test mail.", "Test mail", strTestMail)
            ' A cancelled InputBox returns an empty string, so nothing is sent.
            If strTestMail <> "" Then
                clsprs.mailHistory("TestMail", "Test mail from EvveVo Alert", strTestMail, "TACC test mail", 0, "", "1")
                showAlert("Test mail request generated successfully. If test mail not received, please verify your email and domain configurations.", "", False, False)
            End If
            TopMost = True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "cmdTestMail_Click", False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Leaves account add mode by clearing addType, rebinding the account grid with a fresh load
    ''' and restoring the button caption.
    ''' </summary>
    Private Sub cmdcncl_Click(sender As System.Object, e As System.EventArgs) Handles cmdcncl.Click
        addType = ""
        UGMain1.DataSource = Nothing
        LoadAccounts("ALL")
        cmdAdd.Text = "Add"
        cmdcncl.Visible = False
    End Sub
    ''' <summary>
    ''' Resets both the schedule entry and the mail-content editor to idle without saving. Edits in
    ''' RTMail are dropped because only the "Save the Changes" branch writes them. The scheduler is
    ''' reloaded and the day and report inputs are cleared.
    ''' </summary>
    Private Sub btcncl_Click(sender As System.Object, e As System.EventArgs) Handles btcncl.Click
        cmdaddsch.Text = "Add"
        Entrypanel.Enabled = False
        UgScheduler.Enabled = True
        LoadScceduler("ALL")
        UgScheduler.Visible = True
        RTMail.Visible = False
        lblMailContent.Text = "Customize Mail content"
        cmdaddsch.Enabled = True
        btcncl.Visible = False
        clear_cmbdays()
        REport_Clear()
    End Sub
End Class
''' <summary>
''' Item type for combo boxes. ToString returns Description, so the combo shows the name while Value
''' carries the code that cmbCompName_SelectedIndexChanged parses.
''' </summary>
Public Class ValueDescriptionPair
    Public Value As Object
    Public Description As String
    Public Sub New(ByVal NewValue As Object, ByVal NewDescription As String)
        Value = NewValue
        Description = NewDescription
    End Sub
    Public Overrides Function ToString() As String
        Return Description
    End Function
End Class
