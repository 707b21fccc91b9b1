''' <summary>
''' Maintains the per-domain SMTP settings (server, port, SSL flag) held in TA_MAIL_Domain_SETTINGS.
''' loadDomains fills the combo box and resets the form to browse mode. Picking a domain loads its
''' settings for editing, and the add button switches to a free-text domain box. The AddType field
''' carries the chosen mode to cmdSave_Click, which inserts a new row in "ADD" mode and otherwise
''' updates the selected domain. Cancel, back and a successful save all reload the form through
''' loadDomains.
''' </summary>
Public Class frmDomain
    ''' <summary>
    ''' "ADD" means a new domain is being entered; an empty string means Save updates the domain
    ''' selected in the combo box.
    ''' </summary>
    Dim AddType As String = ""
    Private Sub frmDomain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ControlBox = False
        Call loadDomains()
    End Sub

    Sub loadDomains()
        Dim tmpDataTable As New DataTable
        ' Grouping by TMDS_Domain lists each domain once, even if several rows share it.
        tmpDataTable = SQLCONN.GetDataTable("select TMDS_Domain from TA_MAIL_Domain_SETTINGS group by TMDS_Domain ", Nothing)
        cmbDomainName.Items.Clear()
        Dim count As Integer
        For count = 0 To tmpDataTable.Rows.Count - 1
            cmbDomainName.Items.Add(tmpDataTable.Rows(count).Item("TMDS_Domain"))
        Next
        ' Clearing AddType here means every return to browse mode (cancel, back, after save)
        ' leaves the form in edit mode.
        AddType = ""
        cmdSave.Enabled = False
        Call clear()
        cmdAdd.Enabled = True
        cmbDomainName.SelectedText = ""
        cmdcancel.Visible = False
        cmdAdd.Visible = True
        cmdSave.Visible = True
        cmdCose.Visible = True
        cmbDomainName.Visible = True
        txtDomainName.Visible = False
        cmdback.Visible = False
    End Sub

    Sub clear()
        txtDomainName.Text = ""
        txtPORt.Text = ""
        txtSMTP.Text = ""
        txtSSL.Text = ""

    End Sub
    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Try
            cmdSave.Enabled = True
            cmbDomainName.Visible = False
            txtDomainName.Visible = True
            Call clear()
            txtDomainName.Focus()
            AddType = "ADD"

            cmdAdd.Enabled = False
            cmdback.Visible = True
        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmDomain", "cmdAdd click event", True, "")
        End Try

    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        ' The fields are checked in this order, and only the first empty one is reported. Nothing
        ' else is checked, so any non-empty text is accepted.
        If txtDomainName.Text = "" Then
            MsgBox("Please enter Domain Name", MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        ElseIf txtPORt.Text = "" Then
            MsgBox("Please enter Port No", MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        ElseIf txtSMTP.Text = "" Then
            MsgBox("Please enter SMTP Server Name", MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        ElseIf txtSSL.Text = "" Then
            MsgBox("Please enter SSL Enabled[0/1]", MsgBoxStyle.Critical, Me.Text)
            Exit Sub
        End If
        Dim strSql As String = ""
        Try

            If AddType = "ADD" Then
                Dim count As Integer
                ' The duplicate check only compares against the names loaded into the combo box by
                ' the last loadDomains.
                For count = 0 To cmbDomainName.Items.Count - 1
                    If cmbDomainName.Items.Item(count) = txtDomainName.Text Then
                        MsgBox("Domain Name already available!", MsgBoxStyle.Critical, Me.Text)
                        Exit Sub
                    End If
                Next
                ' The port goes to TMDS_SMTPPort and the SSL flag to TMDS_SMTP_SSL. The POP3,
                ' TMDS_PORT and TMDS_SSL columns get empty strings. Each value has its single
                ' quotes doubled, so O'Hara becomes O''Hara inside the literal.
                strSql = "insert into TA_MAIL_Domain_SETTINGS (TMDS_DOMAIN,TMDS_SMTPSER,TMDS_POP3SER,TMDS_PORT,TMDS_SSL,TMDS_SMTPPort,TMDS_POP3_SSL,TMDS_SMTP_SSL,TMDS_POP3Port)" & _
                " values('" & txtDomainName.Text.Replace("'", "''") & "','" & txtSMTP.Text.Replace("'", "''") & "','','','','" & txtPORt.Text.Replace("'", "''") & "','','" & txtSSL.Text.Replace("'", "''") & "','')"
            Else
                ' Only the three SMTP columns change, on every row whose TMDS_DOMAIN equals the
                ' selected combo text. The domain name itself is never renamed.
                strSql = "update TA_MAIL_Domain_SETTINGS  set TMDS_SMTPSER='" & txtSMTP.Text.Replace("'", "''") & "'," & _
               "TMDS_SMTPPort='" & txtPORt.Text.Replace("'", "''") & "',TMDS_SMTP_SSL='" & txtSSL.Text.Replace("'", "''") & "'" & _
               " where TMDS_DOMAIN='" & cmbDomainName.Text.Replace("'", "''") & "'"
            End If
            SQLCONN.ExecuteQry(strSql, True, Nothing, 30000)
            AddType = ""
            ' Reloading picks up a newly inserted domain and resets the buttons and text boxes.
            loadDomains()
            cmbDomainName.Visible = True
            MsgBox("Domin added successfully!", MsgBoxStyle.Information, Me.Text)

        Catch ex As Exception
            WriteErrorLog(ex.Message, True, "frmDomain", "cmdSave_click", True, "")
        End Try
    End Sub

    Private Sub cmdCose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCose.Click
        ' The form is disposed before frmEmail.LoadDomain(0) is called.
        Call Me.Dispose()
        frmEmail.LoadDomain(0)
    End Sub

    Private Sub cmbDomainName_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDomainName.SelectedIndexChanged
        ' Selecting a domain enables Save while AddType stays empty, so Save updates that domain.
        cmdSave.Enabled = True
        Dim tmpdatatable As New DataTable
        tmpdatatable = SQLCONN.GetDataTable("select * from TA_MAIL_Domain_SETTINGS where TMDS_DOMAIN='" & cmbDomainName.Text.Replace("'", "''") & "'", Nothing)
        If tmpdatatable.Rows.Count <> 0 Then
            txtDomainName.Text = tmpdatatable.Rows(0).Item("TMDS_DOMAIN")
            ' Only the first matching row is shown. A NULL column is displayed as "0" rather than
            ' left blank.
            txtSMTP.Text = IIf(IsDBNull(tmpdatatable.Rows(0).Item("TMDS_SMTPSER")), "0", tmpdatatable.Rows(0).Item("TMDS_SMTPSER").ToString)
            txtPORt.Text = IIf(IsDBNull(tmpdatatable.Rows(0).Item("TMDS_SMTPPort")), "0", tmpdatatable.Rows(0).Item("TMDS_SMTPPort").ToString)
            txtSSL.Text = IIf(IsDBNull(tmpdatatable.Rows(0).Item("TMDS_SMTP_SSL")), "0", tmpdatatable.Rows(0).Item("TMDS_SMTP_SSL").ToString)

        End If
        ' Add is hidden while a domain is being edited. Cancel brings it back through loadDomains.
        cmdAdd.Visible = False
        cmdcancel.Visible = True
    End Sub

    Private Sub cmdcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdcancel.Click
        Call loadDomains()
    End Sub

    Private Sub cmdback_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdback.Click
        Call loadDomains()
    End Sub
End Class
