Partial Class DeactivationWizard
    Inherits System.Windows.Forms.Form

#Region "windows code"

    Friend WithEvents btnNext2 As System.Windows.Forms.Button
    Friend WithEvents btnExit2 As System.Windows.Forms.Button
    Friend WithEvents lblWelcome As System.Windows.Forms.Label
    Friend WithEvents btnBack2 As System.Windows.Forms.Button
    Friend WithEvents grpPackSelect As SuiteActivation.BufferedGroupBox
    Friend WithEvents grpReqResHandler As SuiteActivation.BufferedGroupBox
    Friend WithEvents grpSerialKey As SuiteActivation.BufferedGroupBox
    Friend WithEvents grpFinishPage As SuiteActivation.BufferedGroupBox
    Friend WithEvents clbPackList As SuiteActivation.BufferedCheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents tbResponse As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents tbRequest As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents linkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents lblStepInfo As System.Windows.Forms.Label
    Friend WithEvents txtSerialkey As System.Windows.Forms.TextBox
    Friend WithEvents LblPacksInfo As System.Windows.Forms.Label
    Friend WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar
    Friend WithEvents lblwelcome2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnViewLog As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents rbOnline As System.Windows.Forms.RadioButton
    Friend WithEvents rbOffline As System.Windows.Forms.RadioButton

    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents linkDeactivate As System.Windows.Forms.LinkLabel
    Friend WithEvents hlpEditor As System.Windows.Forms.HelpProvider

#End Region

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeactivationWizard))
        Me.btnNext2 = New System.Windows.Forms.Button
        Me.btnExit2 = New System.Windows.Forms.Button
        Me.lblWelcome = New System.Windows.Forms.Label
        Me.btnBack2 = New System.Windows.Forms.Button
        Me.lblStepInfo = New System.Windows.Forms.Label
        Me.btnHelp = New System.Windows.Forms.Button
        Me.VScrollBar1 = New System.Windows.Forms.VScrollBar
        Me.Label4 = New System.Windows.Forms.Label
        Me.btnViewLog = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.hlpEditor = New System.Windows.Forms.HelpProvider
        Me.grpPackSelect = New SuiteActivation.BufferedGroupBox
        Me.clbPackList = New SuiteActivation.BufferedCheckedListBox
        Me.lblwelcome2 = New System.Windows.Forms.Label
        Me.grpReqResHandler = New SuiteActivation.BufferedGroupBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.linkDeactivate = New System.Windows.Forms.LinkLabel
        Me.tbResponse = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.tbRequest = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.grpFinishPage = New SuiteActivation.BufferedGroupBox
        Me.LblPacksInfo = New System.Windows.Forms.Label
        Me.linkSupport = New System.Windows.Forms.LinkLabel
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.grpSerialKey = New SuiteActivation.BufferedGroupBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.rbOnline = New System.Windows.Forms.RadioButton
        Me.rbOffline = New System.Windows.Forms.RadioButton
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtSerialkey = New System.Windows.Forms.TextBox
        Me.grpPackSelect.SuspendLayout()
        Me.grpReqResHandler.SuspendLayout()
        Me.grpFinishPage.SuspendLayout()
        Me.grpSerialKey.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnNext2
        '
        Me.btnNext2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNext2.Location = New System.Drawing.Point(339, 348)
        Me.btnNext2.Name = "btnNext2"
        Me.btnNext2.Size = New System.Drawing.Size(72, 24)
        Me.btnNext2.TabIndex = 0
        Me.btnNext2.Text = "&Next"
        Me.ToolTip1.SetToolTip(Me.btnNext2, "Next")
        '
        'btnExit2
        '
        Me.btnExit2.BackColor = System.Drawing.Color.Silver
        Me.btnExit2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnExit2.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.btnExit2.Location = New System.Drawing.Point(416, 348)
        Me.btnExit2.Name = "btnExit2"
        Me.btnExit2.Size = New System.Drawing.Size(72, 24)
        Me.btnExit2.TabIndex = 10
        Me.btnExit2.Text = "E&xit"
        Me.ToolTip1.SetToolTip(Me.btnExit2, "Exit")
        Me.btnExit2.UseVisualStyleBackColor = False
        '
        'lblWelcome
        '
        Me.lblWelcome.BackColor = System.Drawing.Color.Transparent
        Me.lblWelcome.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWelcome.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblWelcome.Location = New System.Drawing.Point(16, 32)
        Me.lblWelcome.Name = "lblWelcome"
        Me.lblWelcome.Size = New System.Drawing.Size(392, 24)
        Me.lblWelcome.TabIndex = 13
        Me.lblWelcome.Text = "This wizard will help you deactivate your copy of DorlaRix."
        '
        'btnBack2
        '
        Me.btnBack2.Enabled = False
        Me.btnBack2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnBack2.Location = New System.Drawing.Point(262, 348)
        Me.btnBack2.Name = "btnBack2"
        Me.btnBack2.Size = New System.Drawing.Size(72, 24)
        Me.btnBack2.TabIndex = 15
        Me.btnBack2.Text = "&Back"
        Me.ToolTip1.SetToolTip(Me.btnBack2, "Back")
        '
        'lblStepInfo
        '
        Me.lblStepInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblStepInfo.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.lblStepInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStepInfo.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblStepInfo.Location = New System.Drawing.Point(400, 35)
        Me.lblStepInfo.Name = "lblStepInfo"
        Me.lblStepInfo.Size = New System.Drawing.Size(88, 16)
        Me.lblStepInfo.TabIndex = 18
        Me.lblStepInfo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnHelp
        '
        Me.btnHelp.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnHelp.Location = New System.Drawing.Point(16, 348)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(72, 24)
        Me.btnHelp.TabIndex = 28
        Me.btnHelp.Text = "&Help"
        Me.ToolTip1.SetToolTip(Me.btnHelp, "Help")
        '
        'VScrollBar1
        '
        Me.VScrollBar1.Location = New System.Drawing.Point(496, 336)
        Me.VScrollBar1.Name = "VScrollBar1"
        Me.VScrollBar1.Size = New System.Drawing.Size(17, 80)
        Me.VScrollBar1.TabIndex = 45
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label4.Location = New System.Drawing.Point(16, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(163, 16)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "Welcome to DorlaRix"
        '
        'btnViewLog
        '
        Me.btnViewLog.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnViewLog.Location = New System.Drawing.Point(97, 348)
        Me.btnViewLog.Name = "btnViewLog"
        Me.btnViewLog.Size = New System.Drawing.Size(82, 24)
        Me.btnViewLog.TabIndex = 48
        Me.btnViewLog.Text = "&View Log"
        Me.ToolTip1.SetToolTip(Me.btnViewLog, "View Log")
        Me.btnViewLog.Visible = False
        '
        'grpPackSelect
        '
        Me.grpPackSelect.BackColor = System.Drawing.Color.Transparent
        Me.grpPackSelect.Controls.Add(Me.clbPackList)
        Me.grpPackSelect.Controls.Add(Me.lblwelcome2)
        Me.grpPackSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpPackSelect.Location = New System.Drawing.Point(-1, 66)
        Me.grpPackSelect.Name = "grpPackSelect"
        Me.grpPackSelect.Size = New System.Drawing.Size(495, 264)
        Me.grpPackSelect.TabIndex = 21
        Me.grpPackSelect.TabStop = False
        '
        'clbPackList
        '
        Me.clbPackList.BackColor = System.Drawing.SystemColors.Window
        Me.clbPackList.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.clbPackList.CheckOnClick = True
        Me.clbPackList.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.clbPackList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.clbPackList.Location = New System.Drawing.Point(16, 106)
        Me.clbPackList.Name = "clbPackList"
        Me.clbPackList.Size = New System.Drawing.Size(472, 138)
        Me.clbPackList.TabIndex = 14
        '
        'lblwelcome2
        '
        Me.lblwelcome2.BackColor = System.Drawing.Color.Transparent
        Me.lblwelcome2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblwelcome2.Location = New System.Drawing.Point(16, 44)
        Me.lblwelcome2.Name = "lblwelcome2"
        Me.lblwelcome2.Size = New System.Drawing.Size(468, 36)
        Me.lblwelcome2.TabIndex = 13
        Me.lblwelcome2.Text = "Welcome to the DorlaRix Deactivation Wizard. Follow a few simple steps and deac" & _
            "tivate your copy."
        '
        'grpReqResHandler
        '
        Me.grpReqResHandler.BackColor = System.Drawing.Color.Transparent
        Me.grpReqResHandler.Controls.Add(Me.Label14)
        Me.grpReqResHandler.Controls.Add(Me.Label16)
        Me.grpReqResHandler.Controls.Add(Me.Label11)
        Me.grpReqResHandler.Controls.Add(Me.Label15)
        Me.grpReqResHandler.Controls.Add(Me.Label17)
        Me.grpReqResHandler.Controls.Add(Me.linkDeactivate)
        Me.grpReqResHandler.Controls.Add(Me.tbResponse)
        Me.grpReqResHandler.Controls.Add(Me.Label12)
        Me.grpReqResHandler.Controls.Add(Me.tbRequest)
        Me.grpReqResHandler.Controls.Add(Me.Label13)
        Me.grpReqResHandler.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpReqResHandler.Location = New System.Drawing.Point(-1, 65)
        Me.grpReqResHandler.Name = "grpReqResHandler"
        Me.grpReqResHandler.Size = New System.Drawing.Size(495, 264)
        Me.grpReqResHandler.TabIndex = 22
        Me.grpReqResHandler.TabStop = False
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Transparent
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(32, 120)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(480, 16)
        Me.Label14.TabIndex = 28
        Me.Label14.Text = "Key and enter it in the box below."
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Transparent
        Me.Label16.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(16, 100)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(496, 16)
        Me.Label16.TabIndex = 27
        Me.Label16.Text = "4. Next, use a CD-ROM or USB Flash drive to copy the Deactivation Response"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(16, 79)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(472, 16)
        Me.Label11.TabIndex = 26
        Me.Label11.Text = "3. The web page will guide you on how to get your Deactivation Response Key."
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Transparent
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(16, 35)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(464, 18)
        Me.Label15.TabIndex = 25
        Me.Label15.Text = "2. Next, use a computer with an Internet connection and launch"
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.Color.Transparent
        Me.Label17.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(16, 14)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(296, 16)
        Me.Label17.TabIndex = 24
        Me.Label17.Text = "1. Copy and store the Deactivation Request Key "
        '
        'linkDeactivate
        '
        Me.linkDeactivate.AutoSize = True
        Me.linkDeactivate.BackColor = System.Drawing.Color.Transparent
        Me.linkDeactivate.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkDeactivate.Location = New System.Drawing.Point(32, 56)
        Me.linkDeactivate.Name = "linkDeactivate"
        Me.linkDeactivate.Size = New System.Drawing.Size(387, 16)
        Me.linkDeactivate.TabIndex = 23
        Me.linkDeactivate.TabStop = True
        Me.linkDeactivate.Text = "http://www.vendor.example/ProductLicense/Deactivate.aspx"
        Me.ToolTip1.SetToolTip(Me.linkDeactivate, "Get your response key here")
        '
        'tbResponse
        '
        Me.tbResponse.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbResponse.Location = New System.Drawing.Point(16, 217)
        Me.tbResponse.Multiline = True
        Me.tbResponse.Name = "tbResponse"
        Me.tbResponse.Size = New System.Drawing.Size(472, 40)
        Me.tbResponse.TabIndex = 15
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Transparent
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(16, 200)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(176, 20)
        Me.Label12.TabIndex = 14
        Me.Label12.Text = "Deactivation Response Key:"
        '
        'tbRequest
        '
        Me.tbRequest.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbRequest.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbRequest.Location = New System.Drawing.Point(16, 159)
        Me.tbRequest.Multiline = True
        Me.tbRequest.Name = "tbRequest"
        Me.tbRequest.ReadOnly = True
        Me.tbRequest.Size = New System.Drawing.Size(472, 38)
        Me.tbRequest.TabIndex = 13
        '
        'Label13
        '
        Me.Label13.BackColor = System.Drawing.Color.Transparent
        Me.Label13.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label13.Location = New System.Drawing.Point(16, 141)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(176, 20)
        Me.Label13.TabIndex = 12
        Me.Label13.Text = "Deactivation Request Key :"
        '
        'grpFinishPage
        '
        Me.grpFinishPage.BackColor = System.Drawing.Color.Transparent
        Me.grpFinishPage.Controls.Add(Me.LblPacksInfo)
        Me.grpFinishPage.Controls.Add(Me.linkSupport)
        Me.grpFinishPage.Controls.Add(Me.Label8)
        Me.grpFinishPage.Controls.Add(Me.Label9)
        Me.grpFinishPage.Controls.Add(Me.Label10)
        Me.grpFinishPage.Location = New System.Drawing.Point(-1, 66)
        Me.grpFinishPage.Name = "grpFinishPage"
        Me.grpFinishPage.Size = New System.Drawing.Size(495, 264)
        Me.grpFinishPage.TabIndex = 24
        Me.grpFinishPage.TabStop = False
        '
        'LblPacksInfo
        '
        Me.LblPacksInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPacksInfo.Location = New System.Drawing.Point(18, 144)
        Me.LblPacksInfo.Name = "LblPacksInfo"
        Me.LblPacksInfo.Size = New System.Drawing.Size(424, 16)
        Me.LblPacksInfo.TabIndex = 7
        '
        'linkSupport
        '
        Me.linkSupport.AutoSize = True
        Me.linkSupport.BackColor = System.Drawing.Color.Transparent
        Me.linkSupport.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.linkSupport.Location = New System.Drawing.Point(308, 202)
        Me.linkSupport.Name = "linkSupport"
        Me.linkSupport.Size = New System.Drawing.Size(159, 16)
        Me.linkSupport.TabIndex = 6
        Me.linkSupport.TabStop = True
        Me.linkSupport.Text = "support@vendor.example"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(16, 29)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(456, 16)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Congratulations! You have successfully deactivated your copy of DorlaRix."
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(16, 203)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(352, 25)
        Me.Label9.TabIndex = 5
        Me.Label9.Text = "If you have any queries or comments, email us at"
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(16, 72)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(456, 24)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "To view the summary of your deactivation, click the 'View Log' button below. "
        '
        'grpSerialKey
        '
        Me.grpSerialKey.BackColor = System.Drawing.Color.Transparent
        Me.grpSerialKey.Controls.Add(Me.Label6)
        Me.grpSerialKey.Controls.Add(Me.Label1)
        Me.grpSerialKey.Controls.Add(Me.rbOnline)
        Me.grpSerialKey.Controls.Add(Me.rbOffline)
        Me.grpSerialKey.Controls.Add(Me.Label7)
        Me.grpSerialKey.Controls.Add(Me.Label2)
        Me.grpSerialKey.Controls.Add(Me.txtSerialkey)
        Me.grpSerialKey.Cursor = System.Windows.Forms.Cursors.Default
        Me.grpSerialKey.Location = New System.Drawing.Point(-1, 66)
        Me.grpSerialKey.Name = "grpSerialKey"
        Me.grpSerialKey.Size = New System.Drawing.Size(495, 264)
        Me.grpSerialKey.TabIndex = 23
        Me.grpSerialKey.TabStop = False
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(36, 208)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(418, 32)
        Me.Label6.TabIndex = 36
        Me.Label6.Text = "(Select this option if you do not have direct internet access or if your firewall" & _
            " blocks access to our server)"
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 152)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(336, 24)
        Me.Label1.TabIndex = 35
        Me.Label1.Text = "(Select this option if you have direct internet access)"
        '
        'rbOnline
        '
        Me.rbOnline.BackColor = System.Drawing.Color.Transparent
        Me.rbOnline.Checked = True
        Me.rbOnline.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbOnline.Location = New System.Drawing.Point(16, 120)
        Me.rbOnline.Name = "rbOnline"
        Me.rbOnline.Size = New System.Drawing.Size(304, 24)
        Me.rbOnline.TabIndex = 33
        Me.rbOnline.TabStop = True
        Me.rbOnline.Text = "Online Deactivation (Recommended)"
        Me.rbOnline.UseVisualStyleBackColor = False
        '
        'rbOffline
        '
        Me.rbOffline.BackColor = System.Drawing.Color.Transparent
        Me.rbOffline.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbOffline.Location = New System.Drawing.Point(16, 176)
        Me.rbOffline.Name = "rbOffline"
        Me.rbOffline.Size = New System.Drawing.Size(304, 24)
        Me.rbOffline.TabIndex = 34
        Me.rbOffline.Text = "Offline Deactivation"
        Me.rbOffline.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(16, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(420, 16)
        Me.Label7.TabIndex = 24
        Me.Label7.Text = "Select an deactivation method:"
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(476, 21)
        Me.Label2.TabIndex = 22
        Me.Label2.Text = "Enter the Serial Key you have received:"
        '
        'txtSerialkey
        '
        Me.txtSerialkey.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSerialkey.Location = New System.Drawing.Point(16, 49)
        Me.txtSerialkey.MaxLength = 19
        Me.txtSerialkey.Name = "txtSerialkey"
        Me.txtSerialkey.Size = New System.Drawing.Size(472, 22)
        Me.txtSerialkey.TabIndex = 23
        '
        'DeactivationWizard
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Silver
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnExit2
        Me.ClientSize = New System.Drawing.Size(496, 384)
        Me.Controls.Add(Me.btnViewLog)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.VScrollBar1)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.lblStepInfo)
        Me.Controls.Add(Me.btnBack2)
        Me.Controls.Add(Me.lblWelcome)
        Me.Controls.Add(Me.btnExit2)
        Me.Controls.Add(Me.btnNext2)
        Me.Controls.Add(Me.grpPackSelect)
        Me.Controls.Add(Me.grpReqResHandler)
        Me.Controls.Add(Me.grpFinishPage)
        Me.Controls.Add(Me.grpSerialKey)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = CLASSNAME
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DorlaRix Deactivation Wizard"
        Me.grpPackSelect.ResumeLayout(False)
        Me.grpReqResHandler.ResumeLayout(False)
        Me.grpReqResHandler.PerformLayout()
        Me.grpFinishPage.ResumeLayout(False)
        Me.grpFinishPage.PerformLayout()
        Me.grpSerialKey.ResumeLayout(False)
        Me.grpSerialKey.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
