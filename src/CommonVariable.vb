' Holds process-wide shared state for the alert client: database connections and command, product
' and database names, customer identity and outlet address fields, mail-setting holders, shared
' XML scratch objects and a desktop alert component. Other code reads and writes these fields
' directly, so any value seen here is whatever the last writer left. setDBName derives the three
' database names from PRODUCT_NAME, so PRODUCT_NAME must be set before it is called, and it must
' be called before dbname, TracDBName or AuditDBName are read.
Imports Infragistics.Win.Misc
Imports System.Data.SqlClient
Imports System.Web
Imports System.Xml
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.CallType

Module CommonVariable

    Public BaseProductExeName As String
    Public DT_GetValues As New DataTable
    Public DT_GetSMSActiveSts As New DataTable
    Public DT_GetEMAILActiveSts As New DataTable
    Public TMPROW() As DataRow
    Public RunMode As String
    Public checkmode As String
    Public mailid As String
    ''' <summary>
    ''' Starts True and stays so until some caller sets it otherwise.
    ''' </summary>
    Public IsserverActive As Boolean = True
    Public Md5Obj As New MD5
    Public OrdNo As String
    Public shopname As String
    Public address1 As String
    Public address2 As String
    Public address3 As String
    Public statename As String
    Public PassCode As String
    Public CustId As Integer
    Public identity As String
    Public eidentity As String
    Public Notification_valid As Boolean = False
    Public SMS_valid As Boolean = False
    Public ResXML As String
    Public fetchDBName As String
    Public runfrm As RunTimeFrm
    Public AccountsDLL As Object
    Public cmdlinearg() As String
    Public alertsxmlstr As String
    Public SQLCONN As classConnection
    Public TRAN_SQLCONN As classConnection
    Public Alert_SQLCONN As classConnection
    Public SQLCMD As SqlClient.SqlCommand
    Public Alert_INSTANCE As String
    Public PRODUCT_NAME As String
    Public PRODUCTCODE As String
    Public dbname As String
    Public TracDBName As String
    Public AuditDBName As String
    ''' <summary>
    ''' Assigns the main, tracking and audit database names together from one product code. A
    ''' PRODUCT_NAME matching none of the three branches assigns nothing, so the names keep their
    ''' previous values, or Nothing if never set.
    ''' </summary>
    Public Sub setDBName()
        If PRODUCT_NAME = "RPOS7" Then
            dbname = "RPOS7"
            TracDBName = "RPOS7TracDB"
            AuditDBName = "MedAudDBRPOS7"
        ElseIf PRODUCT_NAME = "RPOS6" Then
            dbname = "Medishopdb"
            TracDBName = "RPOSTracDB"
            AuditDBName = "rposauditdb"
        ElseIf PRODUCT_NAME = "DE" Then
            dbname = "AlreLin"
            TracDBName = "DETracDB"
            AuditDBName = "MedAudDBDE"
        End If
    End Sub
    Public STR_MYAPP_PATH As String

    Public StartTime As DateTime
    Public TAserverPath As String
    Public StorePath As String

    Public OrderNo As String
    ''' <summary>
    ''' WithEvents lets procedures in this module handle the alert component's events through
    ''' Handles clauses.
    ''' </summary>
    Public WithEvents Alerter As New Infragistics.Win.Misc.UltraDesktopAlert
    Public uploadlimit As Integer = 100
    Public Migration_sts As Boolean
    Public SG_username As String
    Public SG_pwd As String
    ''' <summary>
    ''' Evaluated once, when the module is first initialised, from the local machine's DNS host
    ''' name.
    ''' </summary>
    Public SG_sytemName As String = System.Net.Dns.GetHostName()
    Public AppTitle As String = "EvveVo Alert Client"
    Public ISEmailEnabled As Integer
    Public ISSMSEnabled As Integer
    Public Emailcontent As String
    Public Signature As String
    Public PalertId As Integer

    Public clsprs As New clsProcess
    ''' <summary>
    ''' These fields have no As clause, so they are typed Object and any value can be stored in
    ''' them.
    ''' </summary>
    Public TmpACCNAME
    Public TmpSMTPSER
    Public TmpPOP3SER
    Public TmpDOMAIN
    Public TmpUserName
    Public TmpPASSWD
    Public TmpMAILADDR
    Public tmpSMTPPORT
    Public TmpSMTPSSL
    Public tmpPOP3PORT
    Public tmpPOP3SSL
    ''' <summary>
    ''' A single document, node list and node shared by every caller, so one caller's load or
    ''' selection replaces another's.
    ''' </summary>
    Public cmn_xd As New System.Xml.XmlDocument
    Public cmn_nodlst As XmlNodeList
    Public cmn_nod As XmlNode
    Public IsDETracPresent As Boolean = True


End Module
