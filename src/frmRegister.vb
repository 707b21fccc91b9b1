''' <summary>
''' Registration dialog with two paths. Buying opens the store page in a browser and closes the
''' dialog in CHECK mode. For an existing customer, the user id is posted to the registration
''' service, and the XML reply decides the outcome. On success, the service user id and passcode are
''' stored, settings are downloaded, a startup entry is added and the mode becomes ACTIVENEW; an
''' initiated reply sets CHECK instead. The closed handler reads RunMode, so every path that should
''' keep the application alive must set it before calling Close.
''' </summary>
Public Class frmRegister
    Private clsprs As New clsProcess
    ''' <summary>
    ''' Only the CHECK and ACTIVENEW modes, which registration sets before closing, just dispose
    ''' the form. Any other mode ends the whole process with End.
    ''' </summary>
    Private Sub frmRegister_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If CommonVariable.RunMode = "CHECK" Or CommonVariable.RunMode = "ACTIVENEW" Then
            Me.Dispose()
        Else
            End
        End If
    End Sub
    Private Sub frmRegister_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The existing-customer panel starts hidden and is shown only when that option is chosen.
        Pnlexisting.Visible = False
        clsprs.commonCode()
        txtUserName.Text = CommonVariable.SG_username

        Me.WindowState = FormWindowState.Normal
        Me.CenterToScreen()
        Me.Focus()
    End Sub
    Private Sub cmdRegister_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRegister.Click
        Dim results As String, serviceMsg As String
        Try
            ' The form is hidden while the request runs. If the existing-customer option has no
            ' user name, it is shown again with focus on that field.
            Me.Hide()
            If Rb_ExistingCust.Checked = True And txtUserName.Text = "" Then
                Me.Show()
                txtUserName.Focus()
                Exit Sub
            End If

            If Rb_buynow.Checked = True Then
                Me.cmdRegister.Enabled = False
                NavigateWebURL(CommonVariable.StorePath & "/alert/register.php?idendity=" & CommonVariable.identity & "&eidendity=" & CommonVariable.eidentity & "&pfamily_code=604-05.0&buyproduct=alert", "default")
                ' RunMode is set before Close so that FormClosed keeps the application alive. Close
                ' ends the dialog's loop: under Mono, a Dispose inside it leaves the main window disabled.
                CommonVariable.RunMode = "CHECK"
                CommonVariable.checkmode = "NEW"
                Me.Close()
            ElseIf Rb_ExistingCust.Checked = True Then
                Me.cmdRegister.Enabled = False
                CommonVariable.OrdNo = CommonVariable.OrdNo

                ' A stored OrderNo longer than five characters replaces OrdNo; a shorter one
                ' leaves the current OrdNo in use.
                If Len(CommonVariable.OrderNo) > 5 Then
                    CommonVariable.OrdNo = CommonVariable.OrderNo
                End If
                ' An all-zero order number gets the trial-version message, and the process then
                ' ends.
                If CommonVariable.OrdNo = "0000000000000000000" Then
                    MsgBox("Access denied!" & vbCrLf & "You have EvveVo " & CommonVariable.PRODUCT_NAME & " is 30 day's trail version. Please register " & CommonVariable.PRODUCT_NAME & " first and then try to register EvveVo Alert", MsgBoxStyle.Information)
                    End
                End If
                lblSts.Text = "Please wait. Registration process in-progress..."
                ' Each query value is URL-encoded so spaces, ampersands and other reserved
                ' characters in the shop name or user id cannot break the query string. The
                ' request is sent as POST.
                results = clsprs.PingTrueserver(CommonVariable.TAserverPath & "/rest/registration/outlet?orderno=" & Web.HttpUtility.UrlEncode(CommonVariable.OrdNo) & "&shopname=" & Web.HttpUtility.UrlEncode(CommonVariable.shopname) & "&userid=" & Web.HttpUtility.UrlEncode(txtUserName.Text) & "&outlettypename=" & Web.HttpUtility.UrlEncode(CommonVariable.PRODUCT_NAME), "POST")
                CommonVariable.mailid = txtUserName.Text

                ' A reply that starts with "error" is logged, and the handler returns without
                ' parsing any XML.
                If results.StartsWith("error") Then
                    CommonVariable.IsserverActive = False
                    ErrorHandler.WriteErrorLog(results.ToLower, True, "frmRegister", "cmdRegister_Click", False, "")
                    Exit Sub
                End If
                ' A reply containing "not active" is parsed only to read its message, and then the
                ' process ends.
                If (results.Contains("not active")) Then
                    CommonVariable.IsserverActive = False
                    CommonVariable.cmn_xd.LoadXml(results)
                    serviceMsg = clsprs.getXMLValue("message")
                    ErrorHandler.WriteErrorLog(serviceMsg, True, "frmRegister", "cmdRegister_Click", False, "")
                    End
                Else
                    CommonVariable.IsserverActive = True
                End If


                ' The reply is loaded as XML, and its status value picks one of three branches.
                ' Any other status does nothing further.
                CommonVariable.cmn_xd.LoadXml(results)
                If clsprs.getXMLValue("status") = "error" Then
                    CommonVariable.IsserverActive = False
                    serviceMsg = clsprs.getXMLValue("message")
                    ErrorHandler.WriteErrorLog(serviceMsg, True, "frmRegister", "cmdRegister_Click", False, "")
                    End
                ElseIf clsprs.getXMLValue("status") = "success" Then
                    ' serviceUserId is implicitly converted to Integer, so a non-numeric value
                    ' throws and is handled by the Catch block.
                    Dim serviceID As Integer = clsprs.getXMLValue("serviceUserId")
                    Dim Pass As String = clsprs.getXMLValue("passcode")
                    clsprs.StoreServiceUserID(serviceID, txtUserName.Text, Pass)
                    clsprs.downloadsetting(CommonVariable.CustId, True, "B", False, Me, False)
                    Me.cmdRegister.Enabled = True
                    ' ACTIVENEW is set before Close so the closed handler disposes the form
                    ' instead of ending the process.
                    CommonVariable.RunMode = "ACTIVENEW"
                    OtherMethods.showAlert("Registration process completed.")
                    AddToStartUp()
                    clsprs.Update_existing_customer_details()
                    Me.Close()
                    lblSts.Text = ""
                ElseIf clsprs.getXMLValue("status") = "initiated" Then
                    Dim msgStr As String = clsprs.getXMLValue("message")
                    ' CHECK with checkmode EXISTING is set before Close, which keeps the
                    ' application running after the dialog closes.
                    CommonVariable.RunMode = "CHECK"
                    CommonVariable.checkmode = "EXISTING"
                    MsgBox(msgStr, MsgBoxStyle.Information)
                    Me.Hide()

                    AddToStartUp()
                    Me.Close()
                    lblSts.Text = ""

                    clsprs.Update_existing_customer_details()
                End If
            End If

        Catch ex As Exception
            ' A "Class not registered" error is logged with browser setup instructions. Every
            ' other error is logged with its own message and the final flag set to True.
            If InStr(ex.Message, "Class not registered", vbBinaryCompare) Then
                ErrorHandler.WriteErrorLog("Default Web browser is not configured properly. Kindly follow the below instruction .   If your using Windows 7\8 operating system, Goto control panel\Default programs>> configure your default browser.", True, "frmRegister", "cmdRegister_Click", False, "")
            Else
                ErrorHandler.WriteErrorLog(ex.Message, True, "frmRegister", "cmdRegister_Click", True, "")
            End If
        End Try
    End Sub

    Private Sub Rb_ExistingCust_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rb_ExistingCust.CheckedChanged

        ' The panel is shown only while buy-now is unchecked. The buy-now handler hides it when
        ' existing-customer is unchecked.
        If Rb_buynow.Checked = False Then
            Pnlexisting.Visible = True
        End If
        txtUserName.Focus()
    End Sub

    Private Sub Rb_buynow_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Rb_buynow.CheckedChanged
        If Rb_ExistingCust.Checked = False Then
            Pnlexisting.Visible = False
        End If
    End Sub

End Class
