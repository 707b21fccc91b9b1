' Designer half of the email form: the constructor builds its controls, Dispose frees the
' designer's component container before the base form, and form-level fields hold state for the
' form's other code.
Imports System.Data.SqlClient
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Web.Mail
Imports System
Imports System.ComponentModel
Imports Infragistics.Win.Misc
Imports Newtonsoft.Json

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmEmail
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only when disposing is True, and the null check
            ' covers forms with no container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally ensures the base form still disposes even if the container's disposal
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Dim row As Integer = 0
    Dim chkflag As Boolean = False
    Dim ItemSelected As Integer
    Dim DECompanyId As Integer = 0
    Dim Empid As Integer
    Dim addType As String = ""
    Dim EmailAlert As Integer
    Dim Reportid As Integer

    Sub New()
        InitializeComponent()
    End Sub
End Class
