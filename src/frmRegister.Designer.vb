<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRegister
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdRegister = New System.Windows.Forms.Button
        Me.Rb_buynow = New System.Windows.Forms.RadioButton
        Me.Rb_ExistingCust = New System.Windows.Forms.RadioButton
        Me.Pnlexisting = New System.Windows.Forms.Panel
        Me.lblUserName = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lblSts = New System.Windows.Forms.Label
        Me.Pnlexisting.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdRegister
        '
        Me.cmdRegister.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdRegister.Location = New System.Drawing.Point(405, 128)
        Me.cmdRegister.Name = "cmdRegister"
        Me.cmdRegister.Size = New System.Drawing.Size(79, 24)
        Me.cmdRegister.TabIndex = 0
        Me.cmdRegister.Text = "Register"
        Me.cmdRegister.UseVisualStyleBackColor = True
        '
        'Rb_buynow
        '
        Me.Rb_buynow.AutoSize = True
        Me.Rb_buynow.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rb_buynow.Location = New System.Drawing.Point(12, 12)
        Me.Rb_buynow.Name = "Rb_buynow"
        Me.Rb_buynow.Size = New System.Drawing.Size(272, 18)
        Me.Rb_buynow.TabIndex = 1
        Me.Rb_buynow.TabStop = True
        Me.Rb_buynow.Text = "I am a new customer to EvveVo Alert "
        Me.Rb_buynow.UseVisualStyleBackColor = True
        '
        'Rb_ExistingCust
        '
        Me.Rb_ExistingCust.AutoSize = True
        Me.Rb_ExistingCust.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Rb_ExistingCust.Location = New System.Drawing.Point(12, 50)
        Me.Rb_ExistingCust.Name = "Rb_ExistingCust"
        Me.Rb_ExistingCust.Size = New System.Drawing.Size(459, 18)
        Me.Rb_ExistingCust.TabIndex = 2
        Me.Rb_ExistingCust.TabStop = True
        Me.Rb_ExistingCust.Text = "I already have EvveVo Alert account and I want to reuse the same."
        Me.Rb_ExistingCust.UseVisualStyleBackColor = True
        '
        'Pnlexisting
        '
        Me.Pnlexisting.Controls.Add(Me.lblUserName)
        Me.Pnlexisting.Controls.Add(Me.txtUserName)
        Me.Pnlexisting.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Pnlexisting.Location = New System.Drawing.Point(38, 74)
        Me.Pnlexisting.Name = "Pnlexisting"
        Me.Pnlexisting.Size = New System.Drawing.Size(446, 39)
        Me.Pnlexisting.TabIndex = 5
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUserName.Location = New System.Drawing.Point(2, 11)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(129, 14)
        Me.lblUserName.TabIndex = 7
        Me.lblUserName.Text = "Registered Email Id"
        '
        'txtUserName
        '
        Me.txtUserName.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserName.Location = New System.Drawing.Point(135, 8)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(305, 22)
        Me.txtUserName.TabIndex = 5
        '
        'lblSts
        '
        Me.lblSts.AutoSize = True
        Me.lblSts.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSts.Location = New System.Drawing.Point(9, 173)
        Me.lblSts.Name = "lblSts"
        Me.lblSts.Size = New System.Drawing.Size(0, 14)
        Me.lblSts.TabIndex = 6
        Me.lblSts.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmRegister
        '
        Me.AcceptButton = Me.cmdRegister
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(499, 167)
        Me.Controls.Add(Me.lblSts)
        Me.Controls.Add(Me.Pnlexisting)
        Me.Controls.Add(Me.Rb_ExistingCust)
        Me.Controls.Add(Me.Rb_buynow)
        Me.Controls.Add(Me.cmdRegister)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRegister"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Register"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.Pnlexisting.ResumeLayout(False)
        Me.Pnlexisting.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdRegister As System.Windows.Forms.Button
    Friend WithEvents Rb_buynow As System.Windows.Forms.RadioButton
    Friend WithEvents Rb_ExistingCust As System.Windows.Forms.RadioButton
    Friend WithEvents Pnlexisting As System.Windows.Forms.Panel
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblSts As System.Windows.Forms.Label

End Class
