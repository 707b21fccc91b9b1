Partial Class frmEmail
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim Appearance9 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance10 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance11 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance12 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance35 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance36 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance37 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance38 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance39 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance40 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance41 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance42 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance43 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance44 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance45 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance46 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance1 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance2 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance3 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance4 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance29 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance30 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance31 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance32 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance72 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance75 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance77 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance76 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance73 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance74 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance52 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance47 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance48 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance49 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance50 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance51 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance97 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance98 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance99 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance100 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance101 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance102 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance103 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance104 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance105 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance106 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance107 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance108 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance109 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance110 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance79 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance88 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance87 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance80 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance81 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance82 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance83 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance84 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance85 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance86 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance111 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance112 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance113 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance114 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance115 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance116 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance117 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance118 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance119 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance120 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance121 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance122 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance13 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance14 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance15 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance16 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance17 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance18 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance19 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance20 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance21 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance22 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance23 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance24 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance78 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance53 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab3 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab7 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab8 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab9 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim Appearance25 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance26 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance27 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance28 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance93 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance94 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance95 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance96 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance198 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance5 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance6 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance7 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance206587 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance206589 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim Appearance206588 As Infragistics.Win.Appearance = New Infragistics.Win.Appearance
        Dim UltraTab17 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab16 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Dim UltraTab18 As Infragistics.Win.UltraWinTabControl.UltraTab = New Infragistics.Win.UltraWinTabControl.UltraTab
        Me.UltraTabPageControl7 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.cmdcncl = New System.Windows.Forms.Button
        Me.chkEnable = New System.Windows.Forms.CheckBox
        Me.lblEmail = New System.Windows.Forms.Label
        Me.cmdTestMail = New System.Windows.Forms.Button
        Me.cmdDomin = New System.Windows.Forms.Button
        Me.UGproperties1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UGMain1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.TxtPass = New Infragistics.Win.UltraWinEditors.UltraTextEditor
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdCose = New System.Windows.Forms.Button
        Me.UltraTabPageControl10 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.chkEventSel = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmdEventClose = New System.Windows.Forms.Button
        Me.cmdEventSave = New System.Windows.Forms.Button
        Me.ugEnableAlert = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraTabPageControl9 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.chkEmpSel = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.cmdEmpClose = New System.Windows.Forms.Button
        Me.cmdEmpMap = New System.Windows.Forms.Button
        Me.ugAlert = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.ugEmp = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraTabPageControl8 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.RTsign = New System.Windows.Forms.RichTextBox
        Me.lblSign = New System.Windows.Forms.Label
        Me.cmdClose = New System.Windows.Forms.Button
        Me.cmdTemplate = New System.Windows.Forms.Button
        Me.lblEmailAlert = New System.Windows.Forms.Label
        Me.cmbEmailAlert = New System.Windows.Forms.ComboBox
        Me.UGDATATAG = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.RTbox = New System.Windows.Forms.RichTextBox
        Me.UltraTabPageControl6 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.lblactiveusername = New System.Windows.Forms.Label
        Me.lblactiveUser = New System.Windows.Forms.Label
        Me.chkSMS = New System.Windows.Forms.CheckBox
        Me.lblSMS = New System.Windows.Forms.Label
        Me.UGSMS = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraTabPageControl1 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.Email = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage2 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraTabPageControl5 = New Infragistics.Win.UltraWinTabControl.UltraTabPageControl
        Me.btcncl = New System.Windows.Forms.Button
        Me.lblcompany = New System.Windows.Forms.Label
        Me.cmbCompName = New System.Windows.Forms.ComboBox
        Me.lblMailContent = New System.Windows.Forms.LinkLabel
        Me.RTMail = New System.Windows.Forms.RichTextBox
        Me.UgScheduler = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.Entrypanel = New System.Windows.Forms.Panel
        Me.lblDate = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Timepicker = New System.Windows.Forms.DateTimePicker
        Me.lblType = New System.Windows.Forms.Label
        Me.lblEmp = New System.Windows.Forms.Label
        Me.lblRep = New System.Windows.Forms.Label
        Me.cmbDates = New System.Windows.Forms.ComboBox
        Me.cmbType = New System.Windows.Forms.ComboBox
        Me.cmbEmpName = New System.Windows.Forms.ComboBox
        Me.cmbReportName = New System.Windows.Forms.ComboBox
        Me.cmbDays = New System.Windows.Forms.CheckedListBox
        Me.cmdaddsch = New System.Windows.Forms.Button
        Me.cmdSchClose = New System.Windows.Forms.Button
        Me.cmbTime = New System.Windows.Forms.CheckedListBox
        Me.TabC = New Infragistics.Win.UltraWinTabControl.UltraTabControl
        Me.UltraTabSharedControlsPage1 = New Infragistics.Win.UltraWinTabControl.UltraTabSharedControlsPage
        Me.UltraTabPageControl7.SuspendLayout()
        CType(Me.UGproperties1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UGMain1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtPass, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl10.SuspendLayout()
        CType(Me.ugEnableAlert, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl9.SuspendLayout()
        CType(Me.ugAlert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ugEmp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl8.SuspendLayout()
        CType(Me.UGDATATAG, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl6.SuspendLayout()
        CType(Me.UGSMS, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.UltraTabPageControl1.SuspendLayout()
        CType(Me.Email, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Email.SuspendLayout()
        Me.UltraTabPageControl5.SuspendLayout()
        CType(Me.UgScheduler, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Entrypanel.SuspendLayout()
        CType(Me.TabC, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabC.SuspendLayout()
        Me.SuspendLayout()
        '
        'UltraTabPageControl7
        '
        Me.UltraTabPageControl7.Controls.Add(Me.cmdcncl)
        Me.UltraTabPageControl7.Controls.Add(Me.chkEnable)
        Me.UltraTabPageControl7.Controls.Add(Me.lblEmail)
        Me.UltraTabPageControl7.Controls.Add(Me.cmdTestMail)
        Me.UltraTabPageControl7.Controls.Add(Me.cmdDomin)
        Me.UltraTabPageControl7.Controls.Add(Me.UGproperties1)
        Me.UltraTabPageControl7.Controls.Add(Me.UGMain1)
        Me.UltraTabPageControl7.Controls.Add(Me.TxtPass)
        Me.UltraTabPageControl7.Controls.Add(Me.cmdAdd)
        Me.UltraTabPageControl7.Controls.Add(Me.cmdCose)
        Me.UltraTabPageControl7.Location = New System.Drawing.Point(1, 41)
        Me.UltraTabPageControl7.Name = "UltraTabPageControl7"
        Me.UltraTabPageControl7.Size = New System.Drawing.Size(820, 538)
        '
        'cmdcncl
        '
        Me.cmdcncl.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.cmdcncl.Location = New System.Drawing.Point(374, 486)
        Me.cmdcncl.Name = "cmdcncl"
        Me.cmdcncl.Size = New System.Drawing.Size(94, 27)
        Me.cmdcncl.TabIndex = 20
        Me.cmdcncl.Text = "Cancel"
        Me.cmdcncl.UseVisualStyleBackColor = True
        Me.cmdcncl.Visible = False
        '
        'chkEnable
        '
        Me.chkEnable.AutoSize = True
        Me.chkEnable.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkEnable.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEnable.Location = New System.Drawing.Point(745, 10)
        Me.chkEnable.Name = "chkEnable"
        Me.chkEnable.Size = New System.Drawing.Size(15, 14)
        Me.chkEnable.TabIndex = 18
        Me.chkEnable.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkEnable.UseVisualStyleBackColor = False
        '
        'lblEmail
        '
        Me.lblEmail.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblEmail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEmail.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmail.Location = New System.Drawing.Point(579, 6)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(198, 21)
        Me.lblEmail.TabIndex = 19
        Me.lblEmail.Text = "Enable Email Alert"
        Me.lblEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdTestMail
        '
        Me.cmdTestMail.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTestMail.Location = New System.Drawing.Point(595, 486)
        Me.cmdTestMail.Name = "cmdTestMail"
        Me.cmdTestMail.Size = New System.Drawing.Size(94, 27)
        Me.cmdTestMail.TabIndex = 17
        Me.cmdTestMail.Text = "Test Mail"
        Me.cmdTestMail.UseVisualStyleBackColor = True
        '
        'cmdDomin
        '
        Me.cmdDomin.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDomin.Location = New System.Drawing.Point(375, 486)
        Me.cmdDomin.Name = "cmdDomin"
        Me.cmdDomin.Size = New System.Drawing.Size(94, 27)
        Me.cmdDomin.TabIndex = 16
        Me.cmdDomin.Text = "Domain "
        Me.cmdDomin.UseVisualStyleBackColor = True
        Me.cmdDomin.Visible = False
        '
        'UGproperties1
        '
        Me.UGproperties1.Anchor = System.Windows.Forms.AnchorStyles.None
        Appearance9.BackColor = System.Drawing.SystemColors.Window
        Appearance9.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UGproperties1.DisplayLayout.Appearance = Appearance9
        Me.UGproperties1.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UGproperties1.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance10.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance10.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance10.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance10.BorderColor = System.Drawing.SystemColors.Window
        Me.UGproperties1.DisplayLayout.GroupByBox.Appearance = Appearance10
        Appearance11.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGproperties1.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance11
        Me.UGproperties1.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance12.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance12.BackColor2 = System.Drawing.SystemColors.Control
        Appearance12.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance12.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGproperties1.DisplayLayout.GroupByBox.PromptAppearance = Appearance12
        Me.UGproperties1.DisplayLayout.MaxColScrollRegions = 1
        Me.UGproperties1.DisplayLayout.MaxRowScrollRegions = 1
        Appearance35.ForeColor = System.Drawing.Color.Black
        Me.UGproperties1.DisplayLayout.Override.ActiveRowAppearance = Appearance35
        Me.UGproperties1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.UGproperties1.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UGproperties1.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance36.BackColor = System.Drawing.SystemColors.Window
        Me.UGproperties1.DisplayLayout.Override.CardAreaAppearance = Appearance36
        Appearance37.BorderColor = System.Drawing.Color.Silver
        Appearance37.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UGproperties1.DisplayLayout.Override.CellAppearance = Appearance37
        Me.UGproperties1.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.UGproperties1.DisplayLayout.Override.CellPadding = 0
        Appearance38.BackColor = System.Drawing.SystemColors.Control
        Appearance38.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance38.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance38.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance38.BorderColor = System.Drawing.SystemColors.Window
        Me.UGproperties1.DisplayLayout.Override.GroupByRowAppearance = Appearance38
        Appearance39.TextHAlignAsString = "Left"
        Me.UGproperties1.DisplayLayout.Override.HeaderAppearance = Appearance39
        Me.UGproperties1.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance40.BackColor = System.Drawing.SystemColors.Window
        Appearance40.BorderColor = System.Drawing.Color.Silver
        Me.UGproperties1.DisplayLayout.Override.RowAppearance = Appearance40
        Appearance41.ForeColor = System.Drawing.Color.Black
        Me.UGproperties1.DisplayLayout.Override.RowSelectorAppearance = Appearance41
        Me.UGproperties1.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ExtendFirstColumn
        Me.UGproperties1.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.UGproperties1.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UGproperties1.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UGproperties1.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
        Appearance42.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UGproperties1.DisplayLayout.Override.TemplateAddRowAppearance = Appearance42
        Me.UGproperties1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UGproperties1.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UGproperties1.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.UGproperties1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UGproperties1.Location = New System.Drawing.Point(3, 369)
        Me.UGproperties1.Name = "UGproperties1"
        Me.UGproperties1.Size = New System.Drawing.Size(812, 100)
        Me.UGproperties1.TabIndex = 15
        '
        'UGMain1
        '
        Me.UGMain1.Anchor = System.Windows.Forms.AnchorStyles.None
        Appearance43.BackColor = System.Drawing.SystemColors.Window
        Appearance43.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UGMain1.DisplayLayout.Appearance = Appearance43
        Me.UGMain1.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UGMain1.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance44.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance44.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance44.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance44.BorderColor = System.Drawing.SystemColors.Window
        Me.UGMain1.DisplayLayout.GroupByBox.Appearance = Appearance44
        Appearance45.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGMain1.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance45
        Me.UGMain1.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance46.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance46.BackColor2 = System.Drawing.SystemColors.Control
        Appearance46.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance46.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGMain1.DisplayLayout.GroupByBox.PromptAppearance = Appearance46
        Me.UGMain1.DisplayLayout.MaxColScrollRegions = 1
        Me.UGMain1.DisplayLayout.MaxRowScrollRegions = 1
        Appearance1.ForeColor = System.Drawing.Color.Black
        Me.UGMain1.DisplayLayout.Override.ActiveRowAppearance = Appearance1
        Me.UGMain1.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.UGMain1.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UGMain1.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance2.BackColor = System.Drawing.SystemColors.Window
        Me.UGMain1.DisplayLayout.Override.CardAreaAppearance = Appearance2
        Appearance3.BorderColor = System.Drawing.Color.Silver
        Appearance3.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UGMain1.DisplayLayout.Override.CellAppearance = Appearance3
        Me.UGMain1.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.UGMain1.DisplayLayout.Override.CellPadding = 0
        Appearance4.BackColor = System.Drawing.SystemColors.Control
        Appearance4.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance4.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance4.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance4.BorderColor = System.Drawing.SystemColors.Window
        Me.UGMain1.DisplayLayout.Override.GroupByRowAppearance = Appearance4
        Appearance29.TextHAlignAsString = "Left"
        Me.UGMain1.DisplayLayout.Override.HeaderAppearance = Appearance29
        Me.UGMain1.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance30.BackColor = System.Drawing.SystemColors.Window
        Appearance30.BorderColor = System.Drawing.Color.Silver
        Me.UGMain1.DisplayLayout.Override.RowAppearance = Appearance30
        Appearance31.ForeColor = System.Drawing.Color.Black
        Me.UGMain1.DisplayLayout.Override.RowSelectorAppearance = Appearance31
        Me.UGMain1.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ExtendFirstColumn
        Me.UGMain1.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.UGMain1.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UGMain1.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UGMain1.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
        Appearance32.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UGMain1.DisplayLayout.Override.TemplateAddRowAppearance = Appearance32
        Me.UGMain1.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UGMain1.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UGMain1.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.UGMain1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UGMain1.Location = New System.Drawing.Point(3, 33)
        Me.UGMain1.Name = "UGMain1"
        Me.UGMain1.Size = New System.Drawing.Size(812, 324)
        Me.UGMain1.TabIndex = 14
        '
        'TxtPass
        '
        Me.TxtPass.Location = New System.Drawing.Point(372, 287)
        Me.TxtPass.Name = "TxtPass"
        Me.TxtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPass.Size = New System.Drawing.Size(42, 21)
        Me.TxtPass.TabIndex = 11
        '
        'cmdAdd
        '
        Me.cmdAdd.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(485, 486)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(94, 27)
        Me.cmdAdd.TabIndex = 2
        Me.cmdAdd.Text = "Add"
        Me.cmdAdd.UseVisualStyleBackColor = True
        '
        'cmdCose
        '
        Me.cmdCose.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdCose.Location = New System.Drawing.Point(700, 486)
        Me.cmdCose.Name = "cmdCose"
        Me.cmdCose.Size = New System.Drawing.Size(94, 27)
        Me.cmdCose.TabIndex = 4
        Me.cmdCose.Text = "Close"
        Me.cmdCose.UseVisualStyleBackColor = True
        '
        'UltraTabPageControl10
        '
        Me.UltraTabPageControl10.Controls.Add(Me.chkEventSel)
        Me.UltraTabPageControl10.Controls.Add(Me.Label2)
        Me.UltraTabPageControl10.Controls.Add(Me.cmdEventClose)
        Me.UltraTabPageControl10.Controls.Add(Me.cmdEventSave)
        Me.UltraTabPageControl10.Controls.Add(Me.ugEnableAlert)
        Me.UltraTabPageControl10.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl10.Name = "UltraTabPageControl10"
        Me.UltraTabPageControl10.Size = New System.Drawing.Size(820, 538)
        '
        'chkEventSel
        '
        Me.chkEventSel.AutoSize = True
        Me.chkEventSel.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkEventSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEventSel.Location = New System.Drawing.Point(745, 10)
        Me.chkEventSel.Name = "chkEventSel"
        Me.chkEventSel.Size = New System.Drawing.Size(15, 14)
        Me.chkEventSel.TabIndex = 14
        Me.chkEventSel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkEventSel.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(639, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(139, 21)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Select All"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdEventClose
        '
        Me.cmdEventClose.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEventClose.Location = New System.Drawing.Point(700, 486)
        Me.cmdEventClose.Name = "cmdEventClose"
        Me.cmdEventClose.Size = New System.Drawing.Size(94, 27)
        Me.cmdEventClose.TabIndex = 6
        Me.cmdEventClose.Text = "Close"
        Me.cmdEventClose.UseVisualStyleBackColor = True
        '
        'cmdEventSave
        '
        Me.cmdEventSave.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEventSave.Location = New System.Drawing.Point(595, 486)
        Me.cmdEventSave.Name = "cmdEventSave"
        Me.cmdEventSave.Size = New System.Drawing.Size(94, 27)
        Me.cmdEventSave.TabIndex = 4
        Me.cmdEventSave.Text = "Save"
        Me.cmdEventSave.UseVisualStyleBackColor = True
        '
        'ugEnableAlert
        '
        Appearance72.BackColor = System.Drawing.SystemColors.Window
        Appearance72.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugEnableAlert.DisplayLayout.Appearance = Appearance72
        Me.ugEnableAlert.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugEnableAlert.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance75.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance75.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance75.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance75.BorderColor = System.Drawing.SystemColors.Window
        Me.ugEnableAlert.DisplayLayout.GroupByBox.Appearance = Appearance75
        Appearance77.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugEnableAlert.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance77
        Me.ugEnableAlert.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance76.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance76.BackColor2 = System.Drawing.SystemColors.Control
        Appearance76.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance76.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugEnableAlert.DisplayLayout.GroupByBox.PromptAppearance = Appearance76
        Me.ugEnableAlert.DisplayLayout.MaxColScrollRegions = 1
        Me.ugEnableAlert.DisplayLayout.MaxRowScrollRegions = 1
        Appearance73.BackColor = System.Drawing.SystemColors.Window
        Appearance73.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugEnableAlert.DisplayLayout.Override.ActiveCellAppearance = Appearance73
        Appearance74.BackColor = System.Drawing.SystemColors.Highlight
        Appearance74.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugEnableAlert.DisplayLayout.Override.ActiveRowAppearance = Appearance74
        Me.ugEnableAlert.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugEnableAlert.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance52.BackColor = System.Drawing.SystemColors.Window
        Me.ugEnableAlert.DisplayLayout.Override.CardAreaAppearance = Appearance52
        Appearance47.BorderColor = System.Drawing.Color.Silver
        Appearance47.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugEnableAlert.DisplayLayout.Override.CellAppearance = Appearance47
        Me.ugEnableAlert.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.ugEnableAlert.DisplayLayout.Override.CellPadding = 0
        Appearance48.BackColor = System.Drawing.SystemColors.Control
        Appearance48.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance48.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance48.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance48.BorderColor = System.Drawing.SystemColors.Window
        Me.ugEnableAlert.DisplayLayout.Override.GroupByRowAppearance = Appearance48
        Appearance49.TextHAlignAsString = "Left"
        Me.ugEnableAlert.DisplayLayout.Override.HeaderAppearance = Appearance49
        Me.ugEnableAlert.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
        Me.ugEnableAlert.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance50.BackColor = System.Drawing.SystemColors.Window
        Appearance50.BorderColor = System.Drawing.Color.Silver
        Appearance50.FontData.Name = "Verdana"
        Appearance50.FontData.SizeInPoints = 9.0!
        Appearance50.ImageHAlign = Infragistics.Win.HAlign.Left
        Me.ugEnableAlert.DisplayLayout.Override.RowAppearance = Appearance50
        Me.ugEnableAlert.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance51.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugEnableAlert.DisplayLayout.Override.TemplateAddRowAppearance = Appearance51
        Me.ugEnableAlert.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugEnableAlert.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugEnableAlert.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.ugEnableAlert.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.ugEnableAlert.Location = New System.Drawing.Point(3, 32)
        Me.ugEnableAlert.Name = "ugEnableAlert"
        Me.ugEnableAlert.Size = New System.Drawing.Size(815, 435)
        Me.ugEnableAlert.TabIndex = 13
        Me.ugEnableAlert.Text = "UltraGrid1"
        '
        'UltraTabPageControl9
        '
        Me.UltraTabPageControl9.Controls.Add(Me.chkEmpSel)
        Me.UltraTabPageControl9.Controls.Add(Me.Label3)
        Me.UltraTabPageControl9.Controls.Add(Me.Label7)
        Me.UltraTabPageControl9.Controls.Add(Me.cmdEmpClose)
        Me.UltraTabPageControl9.Controls.Add(Me.cmdEmpMap)
        Me.UltraTabPageControl9.Controls.Add(Me.ugAlert)
        Me.UltraTabPageControl9.Controls.Add(Me.ugEmp)
        Me.UltraTabPageControl9.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl9.Name = "UltraTabPageControl9"
        Me.UltraTabPageControl9.Size = New System.Drawing.Size(820, 538)
        '
        'chkEmpSel
        '
        Me.chkEmpSel.AutoSize = True
        Me.chkEmpSel.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkEmpSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkEmpSel.Location = New System.Drawing.Point(745, 10)
        Me.chkEmpSel.Name = "chkEmpSel"
        Me.chkEmpSel.Size = New System.Drawing.Size(15, 14)
        Me.chkEmpSel.TabIndex = 19
        Me.chkEmpSel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkEmpSel.UseVisualStyleBackColor = False
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Label3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label3.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(639, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(139, 21)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Select All"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label7.Location = New System.Drawing.Point(8, 479)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(302, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "* Valid E-mail id is mandatory for customising Employee Events."
        '
        'cmdEmpClose
        '
        Me.cmdEmpClose.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEmpClose.Location = New System.Drawing.Point(700, 486)
        Me.cmdEmpClose.Name = "cmdEmpClose"
        Me.cmdEmpClose.Size = New System.Drawing.Size(94, 27)
        Me.cmdEmpClose.TabIndex = 17
        Me.cmdEmpClose.Text = "Close"
        Me.cmdEmpClose.UseVisualStyleBackColor = True
        '
        'cmdEmpMap
        '
        Me.cmdEmpMap.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEmpMap.Location = New System.Drawing.Point(595, 486)
        Me.cmdEmpMap.Name = "cmdEmpMap"
        Me.cmdEmpMap.Size = New System.Drawing.Size(94, 27)
        Me.cmdEmpMap.TabIndex = 15
        Me.cmdEmpMap.Text = "Save"
        Me.cmdEmpMap.UseVisualStyleBackColor = True
        '
        'ugAlert
        '
        Appearance97.BackColor = System.Drawing.SystemColors.Window
        Appearance97.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugAlert.DisplayLayout.Appearance = Appearance97
        Me.ugAlert.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugAlert.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance98.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance98.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance98.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance98.BorderColor = System.Drawing.SystemColors.Window
        Me.ugAlert.DisplayLayout.GroupByBox.Appearance = Appearance98
        Appearance99.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugAlert.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance99
        Me.ugAlert.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance100.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance100.BackColor2 = System.Drawing.SystemColors.Control
        Appearance100.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance100.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugAlert.DisplayLayout.GroupByBox.PromptAppearance = Appearance100
        Me.ugAlert.DisplayLayout.MaxColScrollRegions = 1
        Me.ugAlert.DisplayLayout.MaxRowScrollRegions = 1
        Appearance101.BackColor = System.Drawing.SystemColors.Window
        Appearance101.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugAlert.DisplayLayout.Override.ActiveCellAppearance = Appearance101
        Appearance102.BackColor = System.Drawing.SystemColors.Highlight
        Appearance102.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugAlert.DisplayLayout.Override.ActiveRowAppearance = Appearance102
        Me.ugAlert.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugAlert.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance103.BackColor = System.Drawing.SystemColors.Window
        Me.ugAlert.DisplayLayout.Override.CardAreaAppearance = Appearance103
        Appearance104.BorderColor = System.Drawing.Color.Silver
        Appearance104.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugAlert.DisplayLayout.Override.CellAppearance = Appearance104
        Me.ugAlert.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.ugAlert.DisplayLayout.Override.CellPadding = 0
        Appearance105.BackColor = System.Drawing.SystemColors.Control
        Appearance105.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance105.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance105.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance105.BorderColor = System.Drawing.SystemColors.Window
        Me.ugAlert.DisplayLayout.Override.GroupByRowAppearance = Appearance105
        Appearance106.TextHAlignAsString = "Left"
        Me.ugAlert.DisplayLayout.Override.HeaderAppearance = Appearance106
        Me.ugAlert.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
        Me.ugAlert.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance107.BackColor = System.Drawing.SystemColors.Window
        Appearance107.BorderColor = System.Drawing.Color.Silver
        Me.ugAlert.DisplayLayout.Override.RowAppearance = Appearance107
        Me.ugAlert.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance108.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugAlert.DisplayLayout.Override.TemplateAddRowAppearance = Appearance108
        Me.ugAlert.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugAlert.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugAlert.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.ugAlert.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.ugAlert.Location = New System.Drawing.Point(411, 32)
        Me.ugAlert.Name = "ugAlert"
        Me.ugAlert.Size = New System.Drawing.Size(402, 430)
        Me.ugAlert.TabIndex = 14
        Me.ugAlert.Text = "UltraGrid1"
        '
        'ugEmp
        '
        Appearance109.BackColor = System.Drawing.SystemColors.Window
        Appearance109.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.ugEmp.DisplayLayout.Appearance = Appearance109
        Me.ugEmp.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.ugEmp.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance110.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance110.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance110.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance110.BorderColor = System.Drawing.SystemColors.Window
        Me.ugEmp.DisplayLayout.GroupByBox.Appearance = Appearance110
        Appearance79.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugEmp.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance79
        Me.ugEmp.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance88.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance88.BackColor2 = System.Drawing.SystemColors.Control
        Appearance88.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance88.ForeColor = System.Drawing.SystemColors.GrayText
        Me.ugEmp.DisplayLayout.GroupByBox.PromptAppearance = Appearance88
        Me.ugEmp.DisplayLayout.MaxColScrollRegions = 1
        Me.ugEmp.DisplayLayout.MaxRowScrollRegions = 1
        Appearance87.BackColor = System.Drawing.SystemColors.Window
        Appearance87.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ugEmp.DisplayLayout.Override.ActiveCellAppearance = Appearance87
        Appearance80.BackColor = System.Drawing.SystemColors.Highlight
        Appearance80.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.ugEmp.DisplayLayout.Override.ActiveRowAppearance = Appearance80
        Me.ugEmp.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.ugEmp.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance81.BackColor = System.Drawing.SystemColors.Window
        Me.ugEmp.DisplayLayout.Override.CardAreaAppearance = Appearance81
        Appearance82.BorderColor = System.Drawing.Color.Silver
        Appearance82.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.ugEmp.DisplayLayout.Override.CellAppearance = Appearance82
        Me.ugEmp.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.ugEmp.DisplayLayout.Override.CellPadding = 0
        Appearance83.BackColor = System.Drawing.SystemColors.Control
        Appearance83.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance83.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance83.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance83.BorderColor = System.Drawing.SystemColors.Window
        Me.ugEmp.DisplayLayout.Override.GroupByRowAppearance = Appearance83
        Appearance84.TextHAlignAsString = "Left"
        Me.ugEmp.DisplayLayout.Override.HeaderAppearance = Appearance84
        Me.ugEmp.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
        Me.ugEmp.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance85.BackColor = System.Drawing.SystemColors.Window
        Appearance85.BorderColor = System.Drawing.Color.Silver
        Me.ugEmp.DisplayLayout.Override.RowAppearance = Appearance85
        Me.ugEmp.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance86.BackColor = System.Drawing.SystemColors.ControlLight
        Me.ugEmp.DisplayLayout.Override.TemplateAddRowAppearance = Appearance86
        Me.ugEmp.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.ugEmp.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.ugEmp.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.ugEmp.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.ugEmp.Location = New System.Drawing.Point(3, 32)
        Me.ugEmp.Name = "ugEmp"
        Me.ugEmp.Size = New System.Drawing.Size(402, 430)
        Me.ugEmp.TabIndex = 13
        Me.ugEmp.Text = "UltraGrid1"
        '
        'UltraTabPageControl8
        '
        Me.UltraTabPageControl8.Controls.Add(Me.RTsign)
        Me.UltraTabPageControl8.Controls.Add(Me.lblSign)
        Me.UltraTabPageControl8.Controls.Add(Me.cmdClose)
        Me.UltraTabPageControl8.Controls.Add(Me.cmdTemplate)
        Me.UltraTabPageControl8.Controls.Add(Me.lblEmailAlert)
        Me.UltraTabPageControl8.Controls.Add(Me.cmbEmailAlert)
        Me.UltraTabPageControl8.Controls.Add(Me.UGDATATAG)
        Me.UltraTabPageControl8.Controls.Add(Me.RTbox)
        Me.UltraTabPageControl8.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl8.Name = "UltraTabPageControl8"
        Me.UltraTabPageControl8.Size = New System.Drawing.Size(820, 538)
        '
        'RTsign
        '
        Me.RTsign.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RTsign.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RTsign.Location = New System.Drawing.Point(163, 410)
        Me.RTsign.Name = "RTsign"
        Me.RTsign.Size = New System.Drawing.Size(436, 61)
        Me.RTsign.TabIndex = 9
        Me.RTsign.Text = ""
        '
        'lblSign
        '
        Me.lblSign.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblSign.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSign.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSign.ForeColor = System.Drawing.Color.Black
        Me.lblSign.Location = New System.Drawing.Point(5, 411)
        Me.lblSign.Name = "lblSign"
        Me.lblSign.Size = New System.Drawing.Size(149, 24)
        Me.lblSign.TabIndex = 15
        Me.lblSign.Text = "Signature"
        '
        'cmdClose
        '
        Me.cmdClose.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.Location = New System.Drawing.Point(700, 486)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(94, 27)
        Me.cmdClose.TabIndex = 12
        Me.cmdClose.Text = "Close"
        Me.cmdClose.UseVisualStyleBackColor = True
        '
        'cmdTemplate
        '
        Me.cmdTemplate.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTemplate.Location = New System.Drawing.Point(595, 486)
        Me.cmdTemplate.Name = "cmdTemplate"
        Me.cmdTemplate.Size = New System.Drawing.Size(94, 27)
        Me.cmdTemplate.TabIndex = 10
        Me.cmdTemplate.Text = "Save"
        Me.cmdTemplate.UseVisualStyleBackColor = True
        '
        'lblEmailAlert
        '
        Me.lblEmailAlert.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblEmailAlert.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEmailAlert.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmailAlert.ForeColor = System.Drawing.Color.Black
        Me.lblEmailAlert.Location = New System.Drawing.Point(5, 32)
        Me.lblEmailAlert.Name = "lblEmailAlert"
        Me.lblEmailAlert.Size = New System.Drawing.Size(150, 24)
        Me.lblEmailAlert.TabIndex = 14
        Me.lblEmailAlert.Text = "Email Alerts"
        '
        'cmbEmailAlert
        '
        Me.cmbEmailAlert.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmailAlert.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmailAlert.FormattingEnabled = True
        Me.cmbEmailAlert.Location = New System.Drawing.Point(160, 32)
        Me.cmbEmailAlert.Name = "cmbEmailAlert"
        Me.cmbEmailAlert.Size = New System.Drawing.Size(448, 24)
        Me.cmbEmailAlert.TabIndex = 7
        '
        'UGDATATAG
        '
        Appearance111.BackColor = System.Drawing.SystemColors.Window
        Appearance111.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UGDATATAG.DisplayLayout.Appearance = Appearance111
        Me.UGDATATAG.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UGDATATAG.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance112.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance112.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance112.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance112.BorderColor = System.Drawing.SystemColors.Window
        Me.UGDATATAG.DisplayLayout.GroupByBox.Appearance = Appearance112
        Appearance113.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGDATATAG.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance113
        Me.UGDATATAG.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance114.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance114.BackColor2 = System.Drawing.SystemColors.Control
        Appearance114.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance114.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGDATATAG.DisplayLayout.GroupByBox.PromptAppearance = Appearance114
        Me.UGDATATAG.DisplayLayout.MaxColScrollRegions = 1
        Me.UGDATATAG.DisplayLayout.MaxRowScrollRegions = 1
        Appearance115.BackColor = System.Drawing.SystemColors.Window
        Appearance115.ForeColor = System.Drawing.SystemColors.ControlText
        Me.UGDATATAG.DisplayLayout.Override.ActiveCellAppearance = Appearance115
        Appearance116.BackColor = System.Drawing.SystemColors.Highlight
        Appearance116.ForeColor = System.Drawing.SystemColors.HighlightText
        Me.UGDATATAG.DisplayLayout.Override.ActiveRowAppearance = Appearance116
        Me.UGDATATAG.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UGDATATAG.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance117.BackColor = System.Drawing.SystemColors.Window
        Me.UGDATATAG.DisplayLayout.Override.CardAreaAppearance = Appearance117
        Appearance118.BorderColor = System.Drawing.Color.Silver
        Appearance118.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UGDATATAG.DisplayLayout.Override.CellAppearance = Appearance118
        Me.UGDATATAG.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.UGDATATAG.DisplayLayout.Override.CellPadding = 0
        Appearance119.BackColor = System.Drawing.SystemColors.Control
        Appearance119.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance119.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance119.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance119.BorderColor = System.Drawing.SystemColors.Window
        Me.UGDATATAG.DisplayLayout.Override.GroupByRowAppearance = Appearance119
        Appearance120.TextHAlignAsString = "Left"
        Me.UGDATATAG.DisplayLayout.Override.HeaderAppearance = Appearance120
        Me.UGDATATAG.DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortSingle
        Me.UGDATATAG.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance121.BackColor = System.Drawing.SystemColors.Window
        Appearance121.BorderColor = System.Drawing.Color.Silver
        Me.UGDATATAG.DisplayLayout.Override.RowAppearance = Appearance121
        Me.UGDATATAG.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Appearance122.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UGDATATAG.DisplayLayout.Override.TemplateAddRowAppearance = Appearance122
        Me.UGDATATAG.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UGDATATAG.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UGDATATAG.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.UGDATATAG.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.UGDATATAG.Location = New System.Drawing.Point(614, 32)
        Me.UGDATATAG.Name = "UGDATATAG"
        Me.UGDATATAG.Size = New System.Drawing.Size(201, 439)
        Me.UGDATATAG.TabIndex = 12
        Me.UGDATATAG.Text = "UltraGrid1"
        '
        'RTbox
        '
        Me.RTbox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RTbox.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RTbox.Location = New System.Drawing.Point(5, 62)
        Me.RTbox.Name = "RTbox"
        Me.RTbox.Size = New System.Drawing.Size(599, 341)
        Me.RTbox.TabIndex = 8
        Me.RTbox.Text = ""
        '
        'UltraTabPageControl6
        '
        Me.UltraTabPageControl6.Controls.Add(Me.lblactiveusername)
        Me.UltraTabPageControl6.Controls.Add(Me.lblactiveUser)
        Me.UltraTabPageControl6.Controls.Add(Me.chkSMS)
        Me.UltraTabPageControl6.Controls.Add(Me.lblSMS)
        Me.UltraTabPageControl6.Controls.Add(Me.UGSMS)
        Me.UltraTabPageControl6.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl6.Name = "UltraTabPageControl6"
        Me.UltraTabPageControl6.Size = New System.Drawing.Size(832, 569)
        '
        'lblactiveusername
        '
        Me.lblactiveusername.AutoSize = True
        Me.lblactiveusername.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblactiveusername.Location = New System.Drawing.Point(153, 24)
        Me.lblactiveusername.Name = "lblactiveusername"
        Me.lblactiveusername.Size = New System.Drawing.Size(39, 14)
        Me.lblactiveusername.TabIndex = 19
        Me.lblactiveusername.Text = "1111"
        '
        'lblactiveUser
        '
        Me.lblactiveUser.AutoSize = True
        Me.lblactiveUser.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblactiveUser.Location = New System.Drawing.Point(12, 24)
        Me.lblactiveUser.Name = "lblactiveUser"
        Me.lblactiveUser.Size = New System.Drawing.Size(135, 14)
        Me.lblactiveUser.TabIndex = 18
        Me.lblactiveUser.Text = "Configured User Id :"
        '
        'chkSMS
        '
        Me.chkSMS.AutoSize = True
        Me.chkSMS.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.chkSMS.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSMS.Location = New System.Drawing.Point(739, 25)
        Me.chkSMS.Name = "chkSMS"
        Me.chkSMS.Size = New System.Drawing.Size(15, 14)
        Me.chkSMS.TabIndex = 16
        Me.chkSMS.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.chkSMS.UseVisualStyleBackColor = False
        '
        'lblSMS
        '
        Me.lblSMS.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblSMS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblSMS.Font = New System.Drawing.Font("Verdana", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSMS.Location = New System.Drawing.Point(382, 18)
        Me.lblSMS.Name = "lblSMS"
        Me.lblSMS.Size = New System.Drawing.Size(392, 26)
        Me.lblSMS.TabIndex = 17
        Me.lblSMS.Text = "Enable SMS Alert "
        Me.lblSMS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'UGSMS
        '
        Me.UGSMS.Anchor = System.Windows.Forms.AnchorStyles.None
        Appearance13.BackColor = System.Drawing.SystemColors.Window
        Appearance13.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UGSMS.DisplayLayout.Appearance = Appearance13
        Me.UGSMS.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UGSMS.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance14.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance14.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance14.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance14.BorderColor = System.Drawing.SystemColors.Window
        Me.UGSMS.DisplayLayout.GroupByBox.Appearance = Appearance14
        Appearance15.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGSMS.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance15
        Me.UGSMS.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance16.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance16.BackColor2 = System.Drawing.SystemColors.Control
        Appearance16.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance16.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UGSMS.DisplayLayout.GroupByBox.PromptAppearance = Appearance16
        Me.UGSMS.DisplayLayout.MaxColScrollRegions = 1
        Me.UGSMS.DisplayLayout.MaxRowScrollRegions = 1
        Appearance17.ForeColor = System.Drawing.Color.Black
        Me.UGSMS.DisplayLayout.Override.ActiveRowAppearance = Appearance17
        Me.UGSMS.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.UGSMS.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UGSMS.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance18.BackColor = System.Drawing.SystemColors.Window
        Me.UGSMS.DisplayLayout.Override.CardAreaAppearance = Appearance18
        Appearance19.BorderColor = System.Drawing.Color.Silver
        Appearance19.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UGSMS.DisplayLayout.Override.CellAppearance = Appearance19
        Me.UGSMS.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.UGSMS.DisplayLayout.Override.CellPadding = 0
        Appearance20.BackColor = System.Drawing.SystemColors.Control
        Appearance20.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance20.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance20.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance20.BorderColor = System.Drawing.SystemColors.Window
        Me.UGSMS.DisplayLayout.Override.GroupByRowAppearance = Appearance20
        Appearance21.TextHAlignAsString = "Left"
        Me.UGSMS.DisplayLayout.Override.HeaderAppearance = Appearance21
        Me.UGSMS.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance22.BackColor = System.Drawing.SystemColors.Window
        Appearance22.BorderColor = System.Drawing.Color.Silver
        Me.UGSMS.DisplayLayout.Override.RowAppearance = Appearance22
        Appearance23.ForeColor = System.Drawing.Color.Black
        Me.UGSMS.DisplayLayout.Override.RowSelectorAppearance = Appearance23
        Me.UGSMS.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ExtendFirstColumn
        Me.UGSMS.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.UGSMS.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UGSMS.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UGSMS.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
        Appearance24.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UGSMS.DisplayLayout.Override.TemplateAddRowAppearance = Appearance24
        Me.UGSMS.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UGSMS.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UGSMS.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.UGSMS.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UGSMS.Location = New System.Drawing.Point(12, 60)
        Me.UGSMS.Name = "UGSMS"
        Me.UGSMS.Size = New System.Drawing.Size(807, 200)
        Me.UGSMS.TabIndex = 15
        '
        'UltraTabPageControl1
        '
        Me.UltraTabPageControl1.Controls.Add(Me.Email)
        Me.UltraTabPageControl1.Location = New System.Drawing.Point(1, 41)
        Me.UltraTabPageControl1.Name = "UltraTabPageControl1"
        Me.UltraTabPageControl1.Size = New System.Drawing.Size(832, 569)
        '
        'Email
        '
        Appearance78.FontData.BoldAsString = "True"
        Appearance78.FontData.ItalicAsString = "False"
        Appearance78.FontData.Name = "Verdana"
        Appearance78.FontData.SizeInPoints = 10.0!
        Appearance78.FontData.StrikeoutAsString = "False"
        Me.Email.Appearance = Appearance78
        Me.Email.Controls.Add(Me.UltraTabSharedControlsPage2)
        Me.Email.Controls.Add(Me.UltraTabPageControl7)
        Me.Email.Controls.Add(Me.UltraTabPageControl8)
        Me.Email.Controls.Add(Me.UltraTabPageControl9)
        Me.Email.Controls.Add(Me.UltraTabPageControl10)
        Me.Email.Location = New System.Drawing.Point(4, 3)
        Me.Email.Name = "Email"
        Me.Email.NavigationStyle = CType(1, Infragistics.Win.UltraWinTabControl.NavigationStyle)
        Me.Email.SharedControlsPage = Me.UltraTabSharedControlsPage2
        Me.Email.Size = New System.Drawing.Size(822, 580)
        Appearance53.FontData.Name = "Verdana"
        Appearance53.FontData.SizeInPoints = 7.0!
        Me.Email.TabHeaderAreaAppearance = Appearance53
        Me.Email.TabIndex = 1
        Me.Email.TabLayoutStyle = CType(2, Infragistics.Win.UltraWinTabs.TabLayoutStyle)
        Me.Email.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
        UltraTab3.TabPage = Me.UltraTabPageControl7
        UltraTab3.Text = "Sender Details"
        UltraTab7.TabPage = Me.UltraTabPageControl10
        UltraTab7.Text = "Customer Events"
        UltraTab8.TabPage = Me.UltraTabPageControl9
        UltraTab8.Text = "Employee Events"
        UltraTab9.TabPage = Me.UltraTabPageControl8
        UltraTab9.Text = "Email Templates"
        Me.Email.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab3, UltraTab7, UltraTab8, UltraTab9})
        Me.Email.TabSize = New System.Drawing.Size(0, 40)
        Me.Email.ViewStyle = CType(4, Infragistics.Win.UltraWinTabControl.ViewStyle)
        '
        'UltraTabSharedControlsPage2
        '
        Me.UltraTabSharedControlsPage2.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage2.Name = "UltraTabSharedControlsPage2"
        Me.UltraTabSharedControlsPage2.Size = New System.Drawing.Size(820, 538)
        '
        'UltraTabPageControl5
        '
        Me.UltraTabPageControl5.Controls.Add(Me.btcncl)
        Me.UltraTabPageControl5.Controls.Add(Me.lblcompany)
        Me.UltraTabPageControl5.Controls.Add(Me.cmbCompName)
        Me.UltraTabPageControl5.Controls.Add(Me.lblMailContent)
        Me.UltraTabPageControl5.Controls.Add(Me.RTMail)
        Me.UltraTabPageControl5.Controls.Add(Me.UgScheduler)
        Me.UltraTabPageControl5.Controls.Add(Me.Entrypanel)
        Me.UltraTabPageControl5.Controls.Add(Me.cmdaddsch)
        Me.UltraTabPageControl5.Controls.Add(Me.cmdSchClose)
        Me.UltraTabPageControl5.Controls.Add(Me.cmbTime)
        Me.UltraTabPageControl5.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabPageControl5.Name = "UltraTabPageControl5"
        Me.UltraTabPageControl5.Size = New System.Drawing.Size(832, 569)
        '
        'btcncl
        '
        Me.btcncl.Font = New System.Drawing.Font("Verdana", 9.75!)
        Me.btcncl.Location = New System.Drawing.Point(495, 531)
        Me.btcncl.Name = "btcncl"
        Me.btcncl.Size = New System.Drawing.Size(94, 27)
        Me.btcncl.TabIndex = 44
        Me.btcncl.Text = "Back"
        Me.btcncl.UseVisualStyleBackColor = True
        Me.btcncl.Visible = False
        '
        'lblcompany
        '
        Me.lblcompany.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblcompany.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblcompany.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblcompany.Location = New System.Drawing.Point(572, 24)
        Me.lblcompany.Name = "lblcompany"
        Me.lblcompany.Size = New System.Drawing.Size(81, 21)
        Me.lblcompany.TabIndex = 43
        Me.lblcompany.Text = "company"
        '
        'cmbCompName
        '
        Me.cmbCompName.FormattingEnabled = True
        Me.cmbCompName.Location = New System.Drawing.Point(650, 24)
        Me.cmbCompName.Name = "cmbCompName"
        Me.cmbCompName.Size = New System.Drawing.Size(171, 21)
        Me.cmbCompName.TabIndex = 42
        '
        'lblMailContent
        '
        Me.lblMailContent.AutoSize = True
        Me.lblMailContent.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMailContent.LinkColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.lblMailContent.Location = New System.Drawing.Point(571, 91)
        Me.lblMailContent.Name = "lblMailContent"
        Me.lblMailContent.Size = New System.Drawing.Size(162, 16)
        Me.lblMailContent.TabIndex = 41
        Me.lblMailContent.TabStop = True
        Me.lblMailContent.Text = "Customize Mail content"
        '
        'RTMail
        '
        Me.RTMail.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.RTMail.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RTMail.Location = New System.Drawing.Point(9, 209)
        Me.RTMail.Name = "RTMail"
        Me.RTMail.Size = New System.Drawing.Size(814, 187)
        Me.RTMail.TabIndex = 40
        Me.RTMail.Text = ""
        '
        'UgScheduler
        '
        Me.UgScheduler.Anchor = System.Windows.Forms.AnchorStyles.None
        Appearance25.BackColor = System.Drawing.SystemColors.Window
        Appearance25.BorderColor = System.Drawing.SystemColors.InactiveCaption
        Me.UgScheduler.DisplayLayout.Appearance = Appearance25
        Me.UgScheduler.DisplayLayout.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Me.UgScheduler.DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.[False]
        Appearance26.BackColor = System.Drawing.SystemColors.ActiveBorder
        Appearance26.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance26.BackGradientStyle = Infragistics.Win.GradientStyle.Vertical
        Appearance26.BorderColor = System.Drawing.SystemColors.Window
        Me.UgScheduler.DisplayLayout.GroupByBox.Appearance = Appearance26
        Appearance27.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UgScheduler.DisplayLayout.GroupByBox.BandLabelAppearance = Appearance27
        Me.UgScheduler.DisplayLayout.GroupByBox.BorderStyle = Infragistics.Win.UIElementBorderStyle.Solid
        Appearance28.BackColor = System.Drawing.SystemColors.ControlLightLight
        Appearance28.BackColor2 = System.Drawing.SystemColors.Control
        Appearance28.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance28.ForeColor = System.Drawing.SystemColors.GrayText
        Me.UgScheduler.DisplayLayout.GroupByBox.PromptAppearance = Appearance28
        Me.UgScheduler.DisplayLayout.MaxColScrollRegions = 1
        Me.UgScheduler.DisplayLayout.MaxRowScrollRegions = 1
        Appearance93.ForeColor = System.Drawing.Color.Black
        Me.UgScheduler.DisplayLayout.Override.ActiveRowAppearance = Appearance93
        Me.UgScheduler.DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.[False]
        Me.UgScheduler.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Dotted
        Me.UgScheduler.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Dotted
        Appearance94.BackColor = System.Drawing.SystemColors.Window
        Me.UgScheduler.DisplayLayout.Override.CardAreaAppearance = Appearance94
        Appearance95.BorderColor = System.Drawing.Color.Silver
        Appearance95.TextTrimming = Infragistics.Win.TextTrimming.EllipsisCharacter
        Me.UgScheduler.DisplayLayout.Override.CellAppearance = Appearance95
        Me.UgScheduler.DisplayLayout.Override.CellClickAction = Infragistics.Win.UltraWinGrid.CellClickAction.CellSelect
        Me.UgScheduler.DisplayLayout.Override.CellPadding = 0
        Appearance96.BackColor = System.Drawing.SystemColors.Control
        Appearance96.BackColor2 = System.Drawing.SystemColors.ControlDark
        Appearance96.BackGradientAlignment = Infragistics.Win.GradientAlignment.Element
        Appearance96.BackGradientStyle = Infragistics.Win.GradientStyle.Horizontal
        Appearance96.BorderColor = System.Drawing.SystemColors.Window
        Me.UgScheduler.DisplayLayout.Override.GroupByRowAppearance = Appearance96
        Appearance198.TextHAlignAsString = "Left"
        Me.UgScheduler.DisplayLayout.Override.HeaderAppearance = Appearance198
        Me.UgScheduler.DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.WindowsXPCommand
        Appearance5.BackColor = System.Drawing.SystemColors.Window
        Appearance5.BorderColor = System.Drawing.Color.Silver
        Me.UgScheduler.DisplayLayout.Override.RowAppearance = Appearance5
        Appearance6.ForeColor = System.Drawing.Color.Black
        Me.UgScheduler.DisplayLayout.Override.RowSelectorAppearance = Appearance6
        Me.UgScheduler.DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ExtendFirstColumn
        Me.UgScheduler.DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.[False]
        Me.UgScheduler.DisplayLayout.Override.SelectTypeCell = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UgScheduler.DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.None
        Me.UgScheduler.DisplayLayout.Override.SelectTypeRow = Infragistics.Win.UltraWinGrid.SelectType.None
        Appearance7.BackColor = System.Drawing.SystemColors.ControlLight
        Me.UgScheduler.DisplayLayout.Override.TemplateAddRowAppearance = Appearance7
        Me.UgScheduler.DisplayLayout.ScrollBounds = Infragistics.Win.UltraWinGrid.ScrollBounds.ScrollToFill
        Me.UgScheduler.DisplayLayout.ScrollStyle = Infragistics.Win.UltraWinGrid.ScrollStyle.Immediate
        Me.UgScheduler.DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.OutlookGroupBy
        Me.UgScheduler.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UgScheduler.Location = New System.Drawing.Point(9, 209)
        Me.UgScheduler.Name = "UgScheduler"
        Me.UgScheduler.Size = New System.Drawing.Size(814, 306)
        Me.UgScheduler.TabIndex = 17
        '
        'Entrypanel
        '
        Me.Entrypanel.Controls.Add(Me.lblDate)
        Me.Entrypanel.Controls.Add(Me.Label1)
        Me.Entrypanel.Controls.Add(Me.Timepicker)
        Me.Entrypanel.Controls.Add(Me.lblType)
        Me.Entrypanel.Controls.Add(Me.lblEmp)
        Me.Entrypanel.Controls.Add(Me.lblRep)
        Me.Entrypanel.Controls.Add(Me.cmbDates)
        Me.Entrypanel.Controls.Add(Me.cmbType)
        Me.Entrypanel.Controls.Add(Me.cmbEmpName)
        Me.Entrypanel.Controls.Add(Me.cmbReportName)
        Me.Entrypanel.Controls.Add(Me.cmbDays)
        Me.Entrypanel.Enabled = False
        Me.Entrypanel.Location = New System.Drawing.Point(9, 24)
        Me.Entrypanel.Name = "Entrypanel"
        Me.Entrypanel.Size = New System.Drawing.Size(556, 174)
        Me.Entrypanel.TabIndex = 29
        '
        'lblDate
        '
        Me.lblDate.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblDate.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDate.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDate.Location = New System.Drawing.Point(282, 142)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(52, 24)
        Me.lblDate.TabIndex = 39
        Me.lblDate.Text = "Date"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 144)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(147, 23)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "Time"
        '
        'Timepicker
        '
        Me.Timepicker.CalendarFont = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Timepicker.CalendarForeColor = System.Drawing.Color.Transparent
        Me.Timepicker.CalendarTitleBackColor = System.Drawing.Color.Transparent
        Me.Timepicker.CalendarTitleForeColor = System.Drawing.Color.Transparent
        Me.Timepicker.CalendarTrailingForeColor = System.Drawing.Color.Transparent
        Me.Timepicker.CustomFormat = "hh:mm tt"
        Me.Timepicker.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Timepicker.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.Timepicker.Location = New System.Drawing.Point(158, 144)
        Me.Timepicker.Name = "Timepicker"
        Me.Timepicker.ShowUpDown = True
        Me.Timepicker.Size = New System.Drawing.Size(92, 21)
        Me.Timepicker.TabIndex = 3
        '
        'lblType
        '
        Me.lblType.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblType.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.Location = New System.Drawing.Point(8, 98)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(147, 23)
        Me.lblType.TabIndex = 36
        Me.lblType.Text = "Type"
        '
        'lblEmp
        '
        Me.lblEmp.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblEmp.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEmp.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEmp.Location = New System.Drawing.Point(8, 52)
        Me.lblEmp.Name = "lblEmp"
        Me.lblEmp.Size = New System.Drawing.Size(147, 24)
        Me.lblEmp.TabIndex = 35
        Me.lblEmp.Text = "Employee Name"
        '
        'lblRep
        '
        Me.lblRep.BackColor = System.Drawing.Color.FromArgb(CType(CType(202, Byte), Integer), CType(CType(226, Byte), Integer), CType(CType(253, Byte), Integer))
        Me.lblRep.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblRep.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRep.Location = New System.Drawing.Point(8, 6)
        Me.lblRep.Name = "lblRep"
        Me.lblRep.Size = New System.Drawing.Size(147, 24)
        Me.lblRep.TabIndex = 34
        Me.lblRep.Text = "Report Name"
        '
        'cmbDates
        '
        Me.cmbDates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbDates.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDates.FormattingEnabled = True
        Me.cmbDates.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31"})
        Me.cmbDates.Location = New System.Drawing.Point(332, 142)
        Me.cmbDates.Name = "cmbDates"
        Me.cmbDates.Size = New System.Drawing.Size(76, 24)
        Me.cmbDates.TabIndex = 4
        '
        'cmbType
        '
        Me.cmbType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbType.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbType.FormattingEnabled = True
        Me.cmbType.Items.AddRange(New Object() {"Daily", "Days", "Monthly"})
        Me.cmbType.Location = New System.Drawing.Point(155, 98)
        Me.cmbType.Name = "cmbType"
        Me.cmbType.Size = New System.Drawing.Size(256, 24)
        Me.cmbType.TabIndex = 2
        '
        'cmbEmpName
        '
        Me.cmbEmpName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEmpName.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbEmpName.FormattingEnabled = True
        Me.cmbEmpName.Location = New System.Drawing.Point(155, 52)
        Me.cmbEmpName.Name = "cmbEmpName"
        Me.cmbEmpName.Size = New System.Drawing.Size(256, 24)
        Me.cmbEmpName.TabIndex = 1
        '
        'cmbReportName
        '
        Me.cmbReportName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cmbReportName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cmbReportName.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbReportName.FormattingEnabled = True
        Me.cmbReportName.Location = New System.Drawing.Point(155, 6)
        Me.cmbReportName.Name = "cmbReportName"
        Me.cmbReportName.Size = New System.Drawing.Size(390, 24)
        Me.cmbReportName.TabIndex = 0
        '
        'cmbDays
        '
        Me.cmbDays.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbDays.FormattingEnabled = True
        Me.cmbDays.Items.AddRange(New Object() {"Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday"})
        Me.cmbDays.Location = New System.Drawing.Point(417, 36)
        Me.cmbDays.Name = "cmbDays"
        Me.cmbDays.Size = New System.Drawing.Size(128, 130)
        Me.cmbDays.TabIndex = 5
        '
        'cmdaddsch
        '
        Me.cmdaddsch.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdaddsch.Location = New System.Drawing.Point(600, 530)
        Me.cmdaddsch.Name = "cmdaddsch"
        Me.cmdaddsch.Size = New System.Drawing.Size(94, 27)
        Me.cmdaddsch.TabIndex = 6
        Me.cmdaddsch.Text = "Add"
        Me.cmdaddsch.UseVisualStyleBackColor = True
        '
        'cmdSchClose
        '
        Me.cmdSchClose.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSchClose.Location = New System.Drawing.Point(705, 530)
        Me.cmdSchClose.Name = "cmdSchClose"
        Me.cmdSchClose.Size = New System.Drawing.Size(94, 27)
        Me.cmdSchClose.TabIndex = 7
        Me.cmdSchClose.Text = "Close"
        Me.cmdSchClose.UseVisualStyleBackColor = True
        '
        'cmbTime
        '
        Me.cmbTime.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmbTime.FormattingEnabled = True
        Me.cmbTime.Location = New System.Drawing.Point(434, 210)
        Me.cmbTime.Name = "cmbTime"
        Me.cmbTime.Size = New System.Drawing.Size(84, 148)
        Me.cmbTime.TabIndex = 4
        Me.cmbTime.Visible = False
        '
        'TabC
        '
        Appearance206587.FontData.BoldAsString = "True"
        Appearance206587.FontData.ItalicAsString = "False"
        Appearance206587.FontData.Name = "Verdana"
        Appearance206587.FontData.SizeInPoints = 10.0!
        Appearance206587.FontData.StrikeoutAsString = "False"
        Me.TabC.Appearance = Appearance206587
        Me.TabC.Controls.Add(Me.UltraTabSharedControlsPage1)
        Me.TabC.Controls.Add(Me.UltraTabPageControl1)
        Me.TabC.Controls.Add(Me.UltraTabPageControl5)
        Me.TabC.Controls.Add(Me.UltraTabPageControl6)
        Me.TabC.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabC.Location = New System.Drawing.Point(0, 0)
        Me.TabC.Name = "TabC"
        Me.TabC.NavigationStyle = CType(1, Infragistics.Win.UltraWinTabControl.NavigationStyle)
        Appearance206589.BackColor = System.Drawing.Color.White
        Me.TabC.SelectedTabAppearance = Appearance206589
        Me.TabC.SharedControlsPage = Me.UltraTabSharedControlsPage1
        Me.TabC.Size = New System.Drawing.Size(834, 611)
        Appearance206588.FontData.Name = "Verdana"
        Appearance206588.FontData.SizeInPoints = 7.0!
        Me.TabC.TabHeaderAreaAppearance = Appearance206588
        Me.TabC.TabIndex = 0
        Me.TabC.TabLayoutStyle = CType(2, Infragistics.Win.UltraWinTabs.TabLayoutStyle)
        Me.TabC.TabOrientation = Infragistics.Win.UltraWinTabs.TabOrientation.TopLeft
        UltraTab17.FixedWidth = 202
        UltraTab17.TabPage = Me.UltraTabPageControl6
        UltraTab17.Text = "SMS"
        UltraTab16.FixedWidth = 202
        UltraTab16.TabPage = Me.UltraTabPageControl1
        UltraTab16.Text = "EMail"
        UltraTab18.FixedWidth = 202
        UltraTab18.TabPage = Me.UltraTabPageControl5
        UltraTab18.Text = "Report Scheduler"
        Me.TabC.Tabs.AddRange(New Infragistics.Win.UltraWinTabControl.UltraTab() {UltraTab17, UltraTab16, UltraTab18})
        Me.TabC.TabSize = New System.Drawing.Size(0, 40)
        Me.TabC.ViewStyle = CType(4, Infragistics.Win.UltraWinTabControl.ViewStyle)
        '
        'UltraTabSharedControlsPage1
        '
        Me.UltraTabSharedControlsPage1.Location = New System.Drawing.Point(-10000, -10000)
        Me.UltraTabSharedControlsPage1.Name = "UltraTabSharedControlsPage1"
        Me.UltraTabSharedControlsPage1.Size = New System.Drawing.Size(832, 569)
        '
        'frmEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(228, Byte), Integer), CType(CType(207, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(834, 611)
        Me.Controls.Add(Me.TabC)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "frmEmail"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EvveVo Alert client configuration"
        Me.TopMost = True
        Me.UltraTabPageControl7.ResumeLayout(False)
        Me.UltraTabPageControl7.PerformLayout()
        CType(Me.UGproperties1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UGMain1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtPass, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl10.ResumeLayout(False)
        Me.UltraTabPageControl10.PerformLayout()
        CType(Me.ugEnableAlert, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl9.ResumeLayout(False)
        Me.UltraTabPageControl9.PerformLayout()
        CType(Me.ugAlert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ugEmp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl8.ResumeLayout(False)
        CType(Me.UGDATATAG, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl6.ResumeLayout(False)
        Me.UltraTabPageControl6.PerformLayout()
        CType(Me.UGSMS, System.ComponentModel.ISupportInitialize).EndInit()
        Me.UltraTabPageControl1.ResumeLayout(False)
        CType(Me.Email, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Email.ResumeLayout(False)
        Me.UltraTabPageControl5.ResumeLayout(False)
        Me.UltraTabPageControl5.PerformLayout()
        CType(Me.UgScheduler, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Entrypanel.ResumeLayout(False)
        CType(Me.TabC, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabC.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
