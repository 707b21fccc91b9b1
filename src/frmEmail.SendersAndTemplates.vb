' Shows mail sender accounts and domain settings in grids, lists customer email alerts with their
' active flag, and lets the user edit an alert's message template and a shared signature. Choosing
' an alert in cmbEmailAlert stores its id in ItemSelected and loads its data tags and stored
' template. Clicking a tag inserts it into the template as a <<TAG>> marker. cmdTemplate_Click
' writes the signature and the template back using ItemSelected, so an alert must have been
' selected first. sendConfig styles UGMain1 by column index and expects the seven-column table
' that LoadAccounts binds. Most methods send exceptions to WriteErrorLog instead of rethrowing
' them.
Imports System.Text.RegularExpressions
Imports System.Math
Imports System.Web.Mail

Partial Public Class frmEmail
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Releases the form and its controls as soon as it has closed.
    ''' </summary>
    Private Sub frmEmail_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub
    Private Sub frmEmail_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.tc
            Dim UserName As String
            Dim dt As New DataTable
            ' Only the value 1 counts as enabled. Any other value of ISEmailEnabled or
            ' ISSMSEnabled, including 0, unchecks the box and greys out its label.
            If ISEmailEnabled = 1 Then
                chkEnable.Checked = True
                lblEmail.Enabled = True
            Else
                chkEnable.Checked = False
                lblEmail.Enabled = False
            End If
            If ISSMSEnabled = 1 Then
                chkSMS.Checked = True
                lblSMS.Enabled = True
            Else
                chkSMS.Checked = False
                lblSMS.Enabled = False
            End If
            Me.WindowState = FormWindowState.Normal
            Me.CenterToScreen()
            Me.Focus()
            ' The name is read before the count. When no active order row exists the name goes
            ' unused, because the labels are hidden below.
            UserName = SQLCONN.GetValueFromTbl("select top 1 tao_sg_user_name from ta_orderno where tao_active=1", True)
            If SQLCONN.GetValueFromTbl("select count(*) from ta_orderno where tao_active=1", True) <> 0 Then
                lblactiveUser.Visible = True
                lblactiveusername.Visible = True
                ' The user name is padded with a space on each side for display.
                lblactiveusername.Text = " " & UserName & " "
            Else
                lblactiveUser.Visible = False
                lblactiveusername.Visible = False

            End If
        Catch ex As Exception
            ' A failure during load is logged with the form and method name and is not rethrown,
            ' so the form still opens.
            WriteErrorLog(ex.Message, True, "frmEmail", "frmEmail_load")
        End Try
    End Sub
    Public Sub LoadAlert()
        Try
            Dim dt As New DataTable
            Dim dtp As Object
            dtp = New DataTable
            dtp.Columns.Add("id")
            dtp.Columns.Add("Email Alert")
            dtp.Columns.Add("TAG")
            dtp.Columns.Add("Active")
            ' The where clause keeps only customer alerts ('C'). The computed Type column is not
            ' copied into the grid table.
            dt = SQLCONN.GetDataTable("select acd_id,Acd_description as EmailAlert,acd_tag,TEA_Active_sts,case  when TEA_Type='E' then 'Employee' when TEA_Type='C' then 'Customer' when TEA_Type='A' then 'Employee\Customer' end Type  from TA_EMail_Alerts inner join alert_config_dtl on TEA_alert_id= acd_id where TEA_Type = 'C' order by EmailAlert")

            Dim Rowp As DataRow
            Dim i As Integer
            For i = 0 To dt.Rows.Count - 1
                Rowp = dtp.NewRow
                Rowp(0) = dt.Rows(i).Item("acd_id")
                Rowp(1) = dt.Rows(i).Item("EmailAlert")
                Rowp(2) = dt.Rows(i).Item("acd_tag")
                ' The Active column becomes a Boolean. 'Y' gives True, and 'N' or any other value
                ' gives False.
                If dt.Rows(i).Item("TEA_Active_sts") = "Y" Then
                    Rowp(3) = True
                Else
                    Rowp(3) = False
                End If
                dtp.Rows.Add(Rowp)
            Next
            ugEnableAlert.DataSource = dtp
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadAlert")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one active account is joined to an existing domain row. On an
    ''' exception it logs the error and falls through, returning False, the Boolean default.
    ''' </summary>
    Public Function CheckEmail() As Boolean
        Try
            If SQLCONN.GetValueFromTbl("select count(TA_ACCNAME) from TA_MAIL_SETTINGS inner join TA_MAIL_Domain_SETTINGS  on TA_domain_id = TMDS_id where TA_isactive=1", True) = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "checkEmail")
        End Try
    End Function
    ''' <summary>
    ''' TYPE "ALL" lists every account and "ADD" lists only accounts with domain id 0. Any other
    ''' value leaves WhereStr empty, which behaves the same as "ALL".
    ''' </summary>
    Public Sub LoadAccounts(ByVal TYPE As String)
        Try
            Dim dt As New DataTable
            Dim dtp As DataTable
            dtp = New DataTable
            Dim dt1 As New DataTable
            Dim dtt As DataTable
            Dim rowt As DataRow
            Dim Rowp As DataRow
            Dim i As Integer
            Dim WhereStr As String = ""
            If TYPE = "ALL" Then
                WhereStr = ""
            ElseIf TYPE = "ADD" Then
                WhereStr = " where TA_domain_id = 0"
            End If
            ' Column order matters because sendConfig and the value-list code address these
            ' columns by index: 3 password, 4 active, 5 domain, 6 stored id. Sno is an Integer so
            ' it sorts numerically.
            dtp.Columns.Add("Sno", GetType(Integer))

            dtp.Columns.Add("Sender NickName")
            dtp.Columns.Add("Email id")
            dtp.Columns.Add("Password")
            dtp.Columns.Add("Active")
            dtp.Columns.Add("Default Domain")
            dtp.Columns.Add("Id")
            dt1 = SQLCONN.GetDataTable("SELECT TA_Id,TA_ACCNAME,TA_DOMAIN,TA_USERNAME,TA_PASSWD,TA_MAILADDR,TA_domain_id,TA_isactive FROM TA_MAIL_SETTINGS " & WhereStr)


            For i = 0 To dt1.Rows.Count - 1
                Rowp = dtp.NewRow
                ' Sno is the 1-based position in the query result, not the stored key. The third
                ' row gets 3, and its TA_Id goes to hidden column 6.
                Rowp(0) = i + 1
                Rowp(1) = dt1.Rows(i).Item("TA_ACCNAME")
                Rowp(2) = dt1.Rows(i).Item("TA_MAILADDR")
                Rowp(3) = dt1.Rows(i).Item("TA_PASSWD")
                Rowp(4) = dt1.Rows(i).Item("TA_isactive")
                Rowp(5) = dt1.Rows(i).Item("TA_domain_id")
                Rowp(6) = dt1.Rows(i).Item("Ta_id")
                dtp.Rows.Add(Rowp)
            Next
            UGMain1.DataSource = dtp
            ' The lists are cleared and recreated on every call, so repeated loads start from a
            ' single empty DomainName list.
            UGMain1.DisplayLayout.ValueLists.Clear()
            UGMain1.DisplayLayout.ValueLists.Add("DomainName")
            With UGMain1.DisplayLayout.Bands(0)
                ' Column 5 holds TA_domain_id. The drop-down shows the domain name whose TMDS_id
                ' matches it. An id with no matching domain row, such as the 0 used by the "ADD"
                ' filter, has no name to show.
                .Columns(5).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .Columns(5).ValueList = _
                Me.UGMain1.DisplayLayout.ValueLists.Item("DomainName")

            End With


            dtt = SQLCONN.GetDataTable("select TMDS_id,TMDS_DOMAIN from TA_MAIL_Domain_SETTINGS ")


            For Each rowt In dtt.Rows
                Dim tmpValueListItem As New Infragistics.Win.ValueListItem
                tmpValueListItem.DataValue = rowt.Item("TMDS_id")
                tmpValueListItem.DisplayText = Convert.ToString(rowt.Item("TMDS_DOMAIN"))
                UGMain1.DisplayLayout.ValueLists.Item("DomainName").ValueListItems.Add(tmpValueListItem)
            Next rowt


        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadAccounts")
        End Try
    End Sub
    ''' <summary>
    ''' Loads only the domain row whose TMDS_id equals id. An unmatched id leaves the grid with
    ''' headers and no rows. TMDS_PORT and TMDS_SSL are selected but not copied, and the port
    ''' columns come from TMDS_SMTPPort and TMDS_POP3Port.
    ''' </summary>
    Public Sub LoadDomain(ByVal id As Integer)
        Try
            Dim dt As New DataTable
            Dim dtp As DataTable
            dtp = New DataTable
            Dim Rowp As DataRow
            Dim i As Integer
            Dim WhereStr As String = ""
            dtp.Columns.Add("Id", GetType(Integer))
            dtp.Columns.Add("DomainName")
            dtp.Columns.Add("SMTP server")
            dtp.Columns.Add("POP server")
            dtp.Columns.Add("SMTP port")
            dtp.Columns.Add("POP port")
            dtp.Columns.Add("SMTP SSL enabled")
            dtp.Columns.Add("POP SSL enabled")
            dt = SQLCONN.GetDataTable("SELECT TMDS_id,TMDS_DOMAIN,TMDS_SMTPSER,TMDS_POP3SER,TMDS_PORT,TMDS_SSL,TMDS_SMTPPort,TMDS_POP3_SSL,TMDS_SMTP_SSL,TMDS_POP3Port FROM TA_MAIL_Domain_SETTINGS where TMDS_id ='" & id & "'")
            For i = 0 To dt.Rows.Count - 1
                Rowp = dtp.NewRow
                Rowp(0) = dt.Rows(i).Item("TMDS_id")
                Rowp(1) = dt.Rows(i).Item("TMDS_DOMAIN")
                Rowp(2) = dt.Rows(i).Item("TMDS_SMTPSER")
                Rowp(3) = dt.Rows(i).Item("TMDS_POP3SER")
                Rowp(4) = dt.Rows(i).Item("TMDS_SMTPPort")
                Rowp(5) = dt.Rows(i).Item("TMDS_POP3Port")
                Rowp(6) = dt.Rows(i).Item("TMDS_SMTP_SSL")
                Rowp(7) = dt.Rows(i).Item("TMDS_POP3_SSL")
                dtp.Rows.Add(Rowp)
            Next
            UGproperties1.DataSource = dtp

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "LoadDomain")
        End Try
    End Sub

    ''' <summary>
    ''' Must run after LoadAccounts has bound its table, since the column indexes up to 6 must
    ''' exist. Column 0 (Sno) is hidden but still drives the ascending sort, column 6 (stored id) is
    ''' hidden, column 3 (password) is edited through TxtPass, and column 4 shows as a check box.
    ''' There is no Try block, so exceptions reach the caller.
    ''' </summary>
    Public Sub sendConfig()

        UGMain1.DisplayLayout.GroupByBox.Hidden = True
        UGMain1.DisplayLayout.Bands(0).Columns(1).Width = 140
        UGMain1.DisplayLayout.Bands(0).Columns(2).Width = 260
        UGMain1.DisplayLayout.Bands(0).Columns(3).Width = 150
        UGMain1.DisplayLayout.Bands(0).Columns(4).Width = 110
        UGMain1.DisplayLayout.Bands(0).Columns(5).Width = 150
        UGMain1.DisplayLayout.Bands(0).Columns(0).Hidden = True
        UGMain1.DisplayLayout.Bands(0).Columns(6).Hidden = True
        UGMain1.DisplayLayout.Bands(0).Columns(3).EditorComponent = TxtPass
        UGMain1.DisplayLayout.Appearance.FontData.SizeInPoints = 10
        UGMain1.DisplayLayout.Appearance.FontData.Name = "Vardana"
        UGMain1.DisplayLayout.Bands(0).Columns(0).CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
        UGMain1.DisplayLayout.Bands(0).Columns(4).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
        UGMain1.DisplayLayout.Bands(0).Columns(0).SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
        UGMain1.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        UGMain1.DisplayLayout.Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        UGMain1.DisplayLayout.Override.HeaderAppearance.BackColor = System.Drawing.Color.LightBlue
        UGMain1.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.Edit
        UGMain1.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
        UGMain1.DisplayLayout.Appearance.TextVAlign = Infragistics.Win.VAlign.Middle
    End Sub
    Private Function emailaddresscheck(ByVal emailaddress As String) As Boolean
        Dim pattern As String = "^[a-zA-Z][\w\.-]*[a-zA-Z0-9]@[a-zA-Z0-9][\w\.-]*[a-zA-Z0-9]\.[a-zA-Z][a-zA-Z\.]*[a-zA-Z]$"
        If Regex.Match(emailaddress, pattern).Success Then
            emailaddresscheck = True
        Else
            emailaddresscheck = False
        End If
    End Function

    Private Sub cmdCose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCose.Click

        Me.Close()

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        ' No account is added here. The message only names the menu path, chosen by PRODUCT_NAME:
        ' "DE", "RPOS6" or "RPOS6.5", or anything else.
        If PRODUCT_NAME = "DE" Then
            MsgBox("Mail Configuration is now moved to POS!" & vbCrLf & "  GoTo Utility --> Common Mail Configuration", MsgBoxStyle.Information)
        ElseIf PRODUCT_NAME = "RPOS6" Or PRODUCT_NAME = "RPOS6.5" Then
            MsgBox("Mail Configuration is now moved to POS!" & vbCrLf & "  GoTo Tools --> Configuration Manager --> Mail Settings", MsgBoxStyle.Information)
        Else
            MsgBox("Mail Configuration is now moved to POS!" & vbCrLf & "  GoTo Tools --> Configuration --> Mail Settings", MsgBoxStyle.Information)
        End If
    End Sub

    Public Sub FileKill(ByVal FileName As String)
        ' Backslashes and single quotes are escaped for the WMI query string literal, so a name
        ' like O'B.exe becomes O\'B.exe inside the quotes.
        Dim qryStr As Object = Replace(Replace(FileName, "\", "\\"), "'", "\'")
        Dim objWMIService = GetObject("Winmgmts:")
        Dim objItem As Object
        Dim objWMIService2 = objWMIService.ExecQuery _
        ("Select * from Win32_Process Where Name ='" & qryStr & "'")

        ' Every running process whose image name equals FileName is terminated. When none match,
        ' nothing happens.
        For Each objItem In objWMIService2
            objItem.Terminate()
        Next
        objWMIService2 = Nothing

    End Sub
    Private Sub MakeEnterActLikeTab( _
     ByVal Grid As Infragistics.Win.UltraWinGrid.UltraGrid)

        ' Copy every Tab key mapping of the grid to the Enter key.
        Dim mappingTabforward As Infragistics.Win.UltraWinGrid.GridKeyActionMapping
        For Each  _
         mapping As Infragistics.Win.UltraWinGrid.GridKeyActionMapping In Grid.KeyActionMappings
            ' The modifier-key fields are copied too. A Tab mapping that requires Shift yields an
            ' Enter mapping that requires Shift, so Shift+Enter repeats whatever Shift+Tab did.
            If mapping.KeyCode = Keys.Tab Then
                mappingTabforward = New Infragistics.Win.UltraWinGrid.GridKeyActionMapping( _
                          Keys.Enter, _
                          mapping.ActionCode, _
                          mapping.StateDisallowed, _
                          mapping.StateRequired, _
                          mapping.SpecialKeysDisallowed, _
                          mapping.SpecialKeysRequired)
                Grid.KeyActionMappings.Add(mappingTabforward)
            End If
        Next
    End Sub
    ''' <summary>
    ''' No Handles clause is attached. When called, it selects the next tab and enables it, and it
    ''' does nothing on the last tab.
    ''' </summary>
    Private Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Email.SelectedTab.Index < (Email.Tabs.Count - 1) Then
            Email.SelectedTab = Email.Tabs(Email.SelectedTab.Index + 1)
            Email.Tabs(Email.SelectedTab.Index).Enabled = True
        End If

    End Sub

    Public Sub LoadEmailAlerts()
        Dim dt As New DataTable

        ' Grouping by id and description lists each alert once, whatever its type, sorted by
        ' description.
        dt = SQLCONN.GetDataTable("select acd_id,Acd_description as EmailAlert from TA_EMail_Alerts inner join alert_config_dtl on TEA_alert_id= acd_id group by acd_id,Acd_description order by Acd_description")
        cmbEmailAlert.Items.Clear()
        For Findex As Integer = 0 To dt.Rows.Count - 1
            cmbEmailAlert.Items.Add(New ValueDescriptionPair(dt.Rows(Findex).Item("ACD_ID"), dt.Rows(Findex).Item("EmailAlert").ToString))
        Next
        If cmbEmailAlert.Items.Count <> 0 Then
            ' Selecting index 0 after Clear raises SelectedIndexChanged, which loads the first
            ' alert's tags and template.
            cmbEmailAlert.SelectedIndex = 0
        End If
    End Sub

    Private Sub cmbEmailAlert_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbEmailAlert.SelectedIndexChanged
        ' The cast assumes every item is a ValueDescriptionPair, as LoadEmailAlerts adds them. The
        ' id stored here is the key cmdTemplate_Click later updates.
        ItemSelected = CType(cmbEmailAlert.SelectedItem, ValueDescriptionPair).Value
        LoadTagsAndTemplate(ItemSelected)
    End Sub
    Public Sub LoadTagsAndTemplate(Alertid As Integer)
        Dim dt As New DataTable
        Dim dtview As New DataTable
        ' Tags are limited to the current PRODUCTCODE, upper-cased, and grouped to remove
        ' duplicates produced by the join. Data Tag lands in column 1, which the InitializeLayout
        ' handler turns into buttons.
        dt = SQLCONN.GetDataTable("select AMI_FIELD_ID,upper(AMI_IDENTIFIER) as [Data Tag],AMI_HQ_TAG from ALERT_MESSAGE_IDENTIFIER inner join ALERT_MESSAGE_FIELDNAME on AMI_ALERT_ID =AMF_ALERT_ID where AMF_PRODUCT_ID=" & PRODUCTCODE & " and AMF_ALERT_ID='" & Alertid & "' group by AMI_FIELD_ID,AMI_IDENTIFIER ,AMI_HQ_TAG order by AMI_IDENTIFIER ")
        UGDATATAG.DataSource = dt
        dtview = SQLCONN.GetDataTable("select TEA_Content from TA_EMail_Alerts where TEA_Alert_ID ='" & Alertid & "'")
        ' Only the first template row is used. When the alert has no row, RTbox keeps whatever
        ' text it already held.
        If dtview.Rows.Count <> 0 Then
            RTbox.Text = dtview.Rows(0).Item("TEA_Content")
        End If

    End Sub
    ''' <summary>
    ''' Only column 1 uses the button style, so e.Cell.Value is the upper-cased data tag.
    ''' </summary>
    Private Sub UGDATATAG_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UGDATATAG.ClickCellButton

        Try
            ' Inserts at RTbox's caret, with a leading space: "Hi" with the caret at 2 plus tag
            ' NAME gives "Hi <<NAME>>".
            RTbox.Text = RTbox.Text.Insert(RTbox.SelectionStart, " <<" & e.Cell.Value & ">>")
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "UGDATATAG_ClickCellButton")
        End Try


    End Sub


    ''' <summary>
    ''' Runs when LoadTagsAndTemplate binds the tag table. It hides the field id (column 0) and HQ
    ''' tag (column 2), leaving only the tag buttons visible.
    ''' </summary>
    Private Sub UGDATATAG_InitializeLayout(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeLayoutEventArgs) Handles UGDATATAG.InitializeLayout
        Dim Layout As Infragistics.Win.UltraWinGrid.UltraGridLayout = Me.UGDATATAG.DisplayLayout
        Layout.GroupByBox.Hidden = True
        Layout.Bands(0).Columns(1).Width = 199
        Layout.Bands(0).Columns(0).Hidden = True
        Layout.Bands(0).Columns(2).Hidden = True
        Layout.Appearance.FontData.Name = "Vardana"
        Layout.Appearance.FontData.SizeInPoints = 9
        Layout.Bands(0).Columns(1).Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Button
        Layout.Bands(0).Columns(1).SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending
        Layout.Bands(0).ColumnFilters.ClearAllFilters()

        Layout.Override.HeaderAppearance.TextHAlign = Infragistics.Win.HAlign.Center
        Layout.Override.HeaderAppearance.BackColor = System.Drawing.Color.LightBlue
        Layout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
        If Layout.Rows.Count <> 0 Then
            ' Only the first row's height is set, and only when a row exists.
            Layout.Rows(0).Height = 26
        End If
        Layout.Appearance.TextVAlign = Infragistics.Win.VAlign.Middle
    End Sub

    Private Sub cmdTemplate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTemplate.Click
        Try
            ' An empty alert box skips saving altogether.
            If cmbEmailAlert.Text = "" Then
                Exit Sub
            End If
            ' The update has no where clause, so every row of TA_Active_Sts gets the signature.
            ' Doubling quotes stores apostrophes literally, so "Don't" is sent as 'Don''t'.
            SQLCONN.ExecuteQry("update TA_Active_Sts set TAS_EMAIL_Sign='" & RTsign.Text.Replace("'", "''") & "'")
            ' The in-memory Signature is kept in step with the value just stored.
            Signature = RTsign.Text

            ' The two updates run separately. If this one fails, the signature is already saved,
            ' the error is logged, and no success message appears.
            SQLCONN.ExecuteQry("update TA_EMail_Alerts set TEA_Content = '" & RTbox.Text.Replace("'", "''") & "' where TEA_Alert_ID = '" & ItemSelected & "'")
            MsgBox("Template saved successfully", MsgBoxStyle.Information, Me.Text)

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmEmail", "cmdTemplate_click")
        End Try
    End Sub

End Class
