''' <summary>
''' Authenticates a user in one of two modes and, on success, replaces itself with the email form. A
''' label's Tag holds the mode: False means a local check against the employee table, and True means
''' an online service login. Clicking the label toggles the mode. The Load handler pre-fills the
''' username according to PRODUCT_NAME. For one product it also fills a company list, which later
''' narrows the local query. Service login first checks through the wininet API that an internet
''' connection exists.
''' </summary>
Public Class frmLogin
    Dim isValidUser As Boolean
    Private Declare Function InternetGetConnectedState Lib "wininet" (ByRef dwflags As Integer, _
            ByVal dwReserved As Integer) As Integer
    Private Sub OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click

        ' This local hides the class-level field, so only the local decides the outcome of this
        ' click.
        Dim isValidUser As Boolean = False
        Dim ProductLicNo, ProductKey As String
        Dim SoftwareCode As Integer

        ' Tag is False after Load and flips on each click of the label.
        If lblIsServiceLogin.Tag = True Then

            If isInternetAvailable() = False Then
                MsgBox("Internet connection is not available. Kindly check your internet connection and try again", MsgBoxStyle.Critical)
                Return
            End If
            ProductLicNo = ""
            ProductKey = ""
            If CommonVariable.PRODUCT_NAME.ToUpper() = "RPOS7" Then

                Dim oLicDtls As String
                SoftwareCode = 1
                ' The stored licence value has its dashes removed before it is split.
                oLicDtls = SQLCONN.GetValueFromTbl("SELECT REPLACE(ISNULL(MSM_RAD_LIC_NO ,''),'-','') FROM MED_SHOP_MAST where MSM_DEFAULT = 1", True, Nothing, 30)
                ' The first 15 characters become the licence number and the rest the key, so a
                ' 25-character value gives 15 and 10. A value shorter than 15 characters makes
                ' Substring throw.
                ProductLicNo = oLicDtls.Substring(0, 15)
                ProductKey = oLicDtls.Substring(15)
            ElseIf CommonVariable.PRODUCT_NAME.ToUpper() = "RPOS6" Then

                Dim oLicDtls As String
                SoftwareCode = 2
                oLicDtls = SQLCONN.GetValueFromTbl("SELECT REPLACE(ISNULL(MSM_RAD_LIC_NO ,''),'-','') FROM MED_SHOP_MAST where MSM_DEFAULT = 1", True, Nothing, 30)
                ProductLicNo = oLicDtls.Substring(0, 15)
                ProductKey = oLicDtls.Substring(15)
            Else
                ' Other products send code 3 with both licence fields left empty.
                SoftwareCode = 3
            End If

            Dim oServiceLogin As ServiceLogin
            oServiceLogin = New ServiceLogin(getLocalData("GFTSERVER", "LOCAL"), UsernameTextBox.Text, PasswordTextBox.Text, SoftwareCode, ProductLicNo, ProductKey)
            isValidUser = oServiceLogin.getServiceLogin()


        Else

            Dim extrapara As String = ""
            If CommonVariable.PRODUCT_NAME = "DE" Then
                ' SelectedValue is the cmpcode with 'C' stripped, as set up in Load, so only
                ' employees of that outlet match.
                extrapara = " and Retail_Outlet_Id =" & cmbcompany.SelectedValue
            Else
                extrapara = ""
            End If

            ' The typed password is hashed to a hex string so it can be compared with the stored
            ' hash.
            Dim pass As String = CommonVariable.Md5Obj.DigestStrToHexStr(PasswordTextBox.Text)
            ' Doubling single quotes keeps a quote in the username inside the SQL literal. Any
            ' count above zero is a match.
            Dim data As Integer = SQLCONN.GetValueFromTbl("select count(*) from  rsm_employee_master where rem_emp_userid='" & UsernameTextBox.Text.Replace("'", "''") & "' and rem_emp_password='" & pass & "'" & extrapara, True, Nothing, 30)

            If data = 0 Then
                isValidUser = False
                MsgBox("Username and password do not match!", MsgBoxStyle.Critical, Text)

            Else
                isValidUser = True
            End If

        End If


        If isValidUser Then
            Me.Hide()

            ' ShowDialog blocks until the email form closes. Only then is this form closed, which
            ' runs FormClosed and disposes it.
            Dim emailForm As New WindowsApplication1.frmEmail()
            emailForm.ShowDialog()
            Me.Close()
            emailForm.Activate()
            emailForm.Dispose()
            emailForm = Nothing


        Else
            UsernameTextBox.Focus()

        End If
    End Sub

   
    Private Sub Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Dispose()

    End Sub

    Private Sub frmLogin_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Me.Dispose()
    End Sub

    Private Sub frmLogin_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Each load starts in local-user mode.
        lblIsServiceLogin.Tag = False

        If CommonVariable.PRODUCT_NAME = "RPOS7" Or CommonVariable.PRODUCT_NAME = "RPOS6" Then
            UsernameTextBox.Text = "Admin"
            cmbcompany.Visible = False
        ElseIf CommonVariable.PRODUCT_NAME = "DE" Then
            UsernameTextBox.Text = "SUPERUSER"

            Dim dtcomp As New DataTable
            dtcomp = SQLCONN.GetDataTable("select replace(cmpcode,'C','') as cmpcode,cname from companymast", Nothing)
            cmbcompany.Visible = True
            cmbcompany.Items.Clear()
            cmbcompany.DataSource = dtcomp
            cmbcompany.DisplayMember = "cname"
            cmbcompany.ValueMember = "cmpcode"
            ' Setting SelectedIndex on an empty list would fail, so it is set only when rows
            ' exist.
            If cmbcompany.Items.Count <> 0 Then
                cmbcompany.SelectedIndex = 0
            End If

        End If


    End Sub

    Private Sub lblIsServiceLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblIsServiceLogin.Click

        ' Flipping the mode clears both credential fields and swaps the background, so the current
        ' mode can be seen.
        lblIsServiceLogin.Tag = Not lblIsServiceLogin.Tag
        UsernameTextBox.Text = ""
        PasswordTextBox.Text = ""
        If lblIsServiceLogin.Tag = True Then
            Me.BackgroundImage = My.Resources.TACC_Service
        Else
            Me.BackgroundImage = My.Resources.TACC_user
        End If
        UsernameTextBox.Focus()


    End Sub
    Public Function isInternetAvailable() As Boolean
        Dim dwConnectioNFlags As Integer
        ' The API returns nonzero when a connection exists, and that value converts to True. The
        ' returned flags are ignored.
        Return InternetGetConnectedState(dwConnectioNFlags, 0)
    End Function
End Class
