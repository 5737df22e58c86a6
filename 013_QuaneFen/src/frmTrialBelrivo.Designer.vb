Partial Class frmTrialBelrivo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents CmdVisit As System.Windows.Forms.Button
    Public WithEvents CmdContinue As System.Windows.Forms.Button
    Public WithEvents LblEvalExpire As System.Windows.Forms.Label
    Public WithEvents lblAddress As System.Windows.Forms.Label
    Public WithEvents LblTelterixSite As System.Windows.Forms.Label
    Public WithEvents LblText As System.Windows.Forms.Label
    Public WithEvents cmdTPI As System.Windows.Forms.Button
    Friend WithEvents cmdActivate As System.Windows.Forms.Button
    Friend WithEvents cmdDeactivate As System.Windows.Forms.Button
    Friend WithEvents picDeactivate As System.Windows.Forms.PictureBox
    Friend WithEvents picContinue As System.Windows.Forms.PictureBox
    Friend WithEvents picActivate As System.Windows.Forms.PictureBox
    Friend WithEvents picBuy As System.Windows.Forms.PictureBox
    Friend WithEvents picClose As System.Windows.Forms.PictureBox
    Friend WithEvents picBuyUp As System.Windows.Forms.PictureBox
    Friend WithEvents picCloseUp As System.Windows.Forms.PictureBox
    Friend WithEvents picContinueUp As System.Windows.Forms.PictureBox
    Friend WithEvents picActivateUp As System.Windows.Forms.PictureBox
    Friend WithEvents lnkSupport As System.Windows.Forms.LinkLabel
    Friend WithEvents picDeactivateUp As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTrialBelrivo))
        Me.CmdVisit = New System.Windows.Forms.Button
        Me.CmdContinue = New System.Windows.Forms.Button
        Me.LblEvalExpire = New System.Windows.Forms.Label
        Me.lblAddress = New System.Windows.Forms.Label
        Me.LblTelterixSite = New System.Windows.Forms.Label
        Me.LblText = New System.Windows.Forms.Label
        Me.cmdTPI = New System.Windows.Forms.Button
        Me.cmdActivate = New System.Windows.Forms.Button
        Me.cmdDeactivate = New System.Windows.Forms.Button
        Me.picDeactivate = New System.Windows.Forms.PictureBox
        Me.picContinue = New System.Windows.Forms.PictureBox
        Me.picActivate = New System.Windows.Forms.PictureBox
        Me.picBuy = New System.Windows.Forms.PictureBox
        Me.picClose = New System.Windows.Forms.PictureBox
        Me.picBuyUp = New System.Windows.Forms.PictureBox
        Me.picCloseUp = New System.Windows.Forms.PictureBox
        Me.picContinueUp = New System.Windows.Forms.PictureBox
        Me.picActivateUp = New System.Windows.Forms.PictureBox
        Me.picDeactivateUp = New System.Windows.Forms.PictureBox
        Me.lnkSupport = New System.Windows.Forms.LinkLabel
        CType(Me.picDeactivate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picContinue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picActivate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBuy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picBuyUp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picCloseUp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picContinueUp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picActivateUp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picDeactivateUp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CmdVisit
        '
        Me.CmdVisit.BackColor = System.Drawing.SystemColors.Control
        Me.CmdVisit.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdVisit.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdVisit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdVisit.Location = New System.Drawing.Point(254, 264)
        Me.CmdVisit.Name = "CmdVisit"
        Me.CmdVisit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdVisit.Size = New System.Drawing.Size(88, 24)
        Me.CmdVisit.TabIndex = 7
        Me.CmdVisit.Text = "&Buy Now!"
        Me.CmdVisit.UseVisualStyleBackColor = False
        '
        'CmdContinue
        '
        Me.CmdContinue.BackColor = System.Drawing.SystemColors.Control
        Me.CmdContinue.Cursor = System.Windows.Forms.Cursors.Default
        Me.CmdContinue.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CmdContinue.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CmdContinue.Location = New System.Drawing.Point(30, 264)
        Me.CmdContinue.Name = "CmdContinue"
        Me.CmdContinue.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.CmdContinue.Size = New System.Drawing.Size(88, 24)
        Me.CmdContinue.TabIndex = 4
        Me.CmdContinue.Text = "&Continue Trial"
        Me.CmdContinue.UseVisualStyleBackColor = False
        '
        'LblEvalExpire
        '
        Me.LblEvalExpire.BackColor = System.Drawing.Color.Transparent
        Me.LblEvalExpire.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblEvalExpire.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblEvalExpire.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblEvalExpire.Location = New System.Drawing.Point(19, 114)
        Me.LblEvalExpire.Name = "LblEvalExpire"
        Me.LblEvalExpire.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblEvalExpire.Size = New System.Drawing.Size(454, 128)
        Me.LblEvalExpire.TabIndex = 7
        Me.LblEvalExpire.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAddress
        '
        Me.lblAddress.BackColor = System.Drawing.Color.White
        Me.lblAddress.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblAddress.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAddress.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblAddress.Location = New System.Drawing.Point(32, 448)
        Me.lblAddress.Name = "lblAddress"
        Me.lblAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblAddress.Size = New System.Drawing.Size(391, 102)
        Me.lblAddress.TabIndex = 8
        Me.lblAddress.Text = "Support: support@partner.example"
        '
        'LblTelterixSite
        '
        Me.LblTelterixSite.BackColor = System.Drawing.Color.White
        Me.LblTelterixSite.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTelterixSite.ForeColor = System.Drawing.Color.Blue
        Me.LblTelterixSite.Location = New System.Drawing.Point(152, 440)
        Me.LblTelterixSite.Name = "LblTelterixSite"
        Me.LblTelterixSite.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblTelterixSite.Size = New System.Drawing.Size(131, 23)
        Me.LblTelterixSite.TabIndex = 9
        Me.LblTelterixSite.Text = "http://www.partner.example"
        Me.LblTelterixSite.Visible = False
        '
        'LblText
        '
        Me.LblText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblText.BackColor = System.Drawing.Color.Transparent
        Me.LblText.Cursor = System.Windows.Forms.Cursors.Default
        Me.LblText.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblText.ForeColor = System.Drawing.SystemColors.ControlText
        Me.LblText.Location = New System.Drawing.Point(19, 114)
        Me.LblText.Name = "LblText"
        Me.LblText.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.LblText.Size = New System.Drawing.Size(454, 128)
        Me.LblText.TabIndex = 10
        Me.LblText.Text = "Label1"
        Me.LblText.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmdTPI
        '
        Me.cmdTPI.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTPI.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdTPI.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTPI.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdTPI.Location = New System.Drawing.Point(584, 40)
        Me.cmdTPI.Name = "cmdTPI"
        Me.cmdTPI.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdTPI.Size = New System.Drawing.Size(121, 35)
        Me.cmdTPI.TabIndex = 11
        Me.cmdTPI.Text = "&Third Party Integration"
        Me.cmdTPI.UseVisualStyleBackColor = False
        Me.cmdTPI.Visible = False
        '
        'cmdActivate
        '
        Me.cmdActivate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdActivate.Location = New System.Drawing.Point(142, 264)
        Me.cmdActivate.Name = "cmdActivate"
        Me.cmdActivate.Size = New System.Drawing.Size(88, 24)
        Me.cmdActivate.TabIndex = 5
        Me.cmdActivate.Text = "&Activate Now"
        '
        'cmdDeactivate
        '
        Me.cmdDeactivate.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDeactivate.Location = New System.Drawing.Point(366, 264)
        Me.cmdDeactivate.Name = "cmdDeactivate"
        Me.cmdDeactivate.Size = New System.Drawing.Size(88, 24)
        Me.cmdDeactivate.TabIndex = 6
        Me.cmdDeactivate.Text = "&Deactivate Now"
        '
        'picDeactivate
        '
        Me.picDeactivate.BackColor = System.Drawing.Color.Transparent
        Me.picDeactivate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picDeactivate.Image = CType(resources.GetObject("picDeactivate.Image"), System.Drawing.Image)
        Me.picDeactivate.Location = New System.Drawing.Point(246, 264)
        Me.picDeactivate.Name = "picDeactivate"
        Me.picDeactivate.Size = New System.Drawing.Size(110, 26)
        Me.picDeactivate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picDeactivate.TabIndex = 12
        Me.picDeactivate.TabStop = False
        '
        'picContinue
        '
        Me.picContinue.BackColor = System.Drawing.Color.Transparent
        Me.picContinue.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picContinue.Image = CType(resources.GetObject("picContinue.Image"), System.Drawing.Image)
        Me.picContinue.Location = New System.Drawing.Point(22, 264)
        Me.picContinue.Name = "picContinue"
        Me.picContinue.Size = New System.Drawing.Size(110, 26)
        Me.picContinue.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picContinue.TabIndex = 13
        Me.picContinue.TabStop = False
        '
        'picActivate
        '
        Me.picActivate.BackColor = System.Drawing.Color.Transparent
        Me.picActivate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picActivate.Image = CType(resources.GetObject("picActivate.Image"), System.Drawing.Image)
        Me.picActivate.Location = New System.Drawing.Point(134, 264)
        Me.picActivate.Name = "picActivate"
        Me.picActivate.Size = New System.Drawing.Size(110, 26)
        Me.picActivate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picActivate.TabIndex = 14
        Me.picActivate.TabStop = False
        '
        'picBuy
        '
        Me.picBuy.BackColor = System.Drawing.Color.Transparent
        Me.picBuy.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picBuy.Image = CType(resources.GetObject("picBuy.Image"), System.Drawing.Image)
        Me.picBuy.Location = New System.Drawing.Point(358, 264)
        Me.picBuy.Name = "picBuy"
        Me.picBuy.Size = New System.Drawing.Size(110, 26)
        Me.picBuy.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBuy.TabIndex = 15
        Me.picBuy.TabStop = False
        '
        'picClose
        '
        Me.picClose.BackColor = System.Drawing.Color.Transparent
        Me.picClose.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picClose.Image = CType(resources.GetObject("picClose.Image"), System.Drawing.Image)
        Me.picClose.Location = New System.Drawing.Point(22, 264)
        Me.picClose.Name = "picClose"
        Me.picClose.Size = New System.Drawing.Size(110, 26)
        Me.picClose.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picClose.TabIndex = 16
        Me.picClose.TabStop = False
        '
        'picBuyUp
        '
        Me.picBuyUp.BackColor = System.Drawing.Color.Transparent
        Me.picBuyUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picBuyUp.Image = CType(resources.GetObject("picBuyUp.Image"), System.Drawing.Image)
        Me.picBuyUp.Location = New System.Drawing.Point(358, 264)
        Me.picBuyUp.Name = "picBuyUp"
        Me.picBuyUp.Size = New System.Drawing.Size(110, 26)
        Me.picBuyUp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picBuyUp.TabIndex = 17
        Me.picBuyUp.TabStop = False
        '
        'picCloseUp
        '
        Me.picCloseUp.BackColor = System.Drawing.Color.Transparent
        Me.picCloseUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picCloseUp.Image = CType(resources.GetObject("picCloseUp.Image"), System.Drawing.Image)
        Me.picCloseUp.Location = New System.Drawing.Point(22, 264)
        Me.picCloseUp.Name = "picCloseUp"
        Me.picCloseUp.Size = New System.Drawing.Size(110, 26)
        Me.picCloseUp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picCloseUp.TabIndex = 18
        Me.picCloseUp.TabStop = False
        '
        'picContinueUp
        '
        Me.picContinueUp.BackColor = System.Drawing.Color.Transparent
        Me.picContinueUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picContinueUp.Image = CType(resources.GetObject("picContinueUp.Image"), System.Drawing.Image)
        Me.picContinueUp.Location = New System.Drawing.Point(22, 264)
        Me.picContinueUp.Name = "picContinueUp"
        Me.picContinueUp.Size = New System.Drawing.Size(110, 26)
        Me.picContinueUp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picContinueUp.TabIndex = 19
        Me.picContinueUp.TabStop = False
        '
        'picActivateUp
        '
        Me.picActivateUp.BackColor = System.Drawing.Color.Transparent
        Me.picActivateUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picActivateUp.Image = CType(resources.GetObject("picActivateUp.Image"), System.Drawing.Image)
        Me.picActivateUp.Location = New System.Drawing.Point(134, 264)
        Me.picActivateUp.Name = "picActivateUp"
        Me.picActivateUp.Size = New System.Drawing.Size(110, 26)
        Me.picActivateUp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picActivateUp.TabIndex = 20
        Me.picActivateUp.TabStop = False
        '
        'picDeactivateUp
        '
        Me.picDeactivateUp.BackColor = System.Drawing.Color.Transparent
        Me.picDeactivateUp.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picDeactivateUp.Image = CType(resources.GetObject("picDeactivateUp.Image"), System.Drawing.Image)
        Me.picDeactivateUp.Location = New System.Drawing.Point(246, 264)
        Me.picDeactivateUp.Name = "picDeactivateUp"
        Me.picDeactivateUp.Size = New System.Drawing.Size(110, 26)
        Me.picDeactivateUp.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picDeactivateUp.TabIndex = 21
        Me.picDeactivateUp.TabStop = False
        '
        'lnkSupport
        '
        Me.lnkSupport.AutoSize = True
        Me.lnkSupport.BackColor = System.Drawing.Color.Transparent
        Me.lnkSupport.Location = New System.Drawing.Point(98, 204)
        Me.lnkSupport.Name = "lnkSupport"
        Me.lnkSupport.Size = New System.Drawing.Size(159, 16)
        Me.lnkSupport.TabIndex = 24
        Me.lnkSupport.TabStop = True
        Me.lnkSupport.Text = "support@vendor.example"
        Me.lnkSupport.Visible = False
        '
        'frmTrialBelrivo
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = New System.Drawing.Size(489, 300)
        Me.ControlBox = False
        Me.Controls.Add(Me.lnkSupport)
        Me.Controls.Add(Me.picDeactivateUp)
        Me.Controls.Add(Me.picActivateUp)
        Me.Controls.Add(Me.picContinueUp)
        Me.Controls.Add(Me.picCloseUp)
        Me.Controls.Add(Me.picBuyUp)
        Me.Controls.Add(Me.picClose)
        Me.Controls.Add(Me.picBuy)
        Me.Controls.Add(Me.picActivate)
        Me.Controls.Add(Me.picContinue)
        Me.Controls.Add(Me.picDeactivate)
        Me.Controls.Add(Me.cmdDeactivate)
        Me.Controls.Add(Me.cmdActivate)
        Me.Controls.Add(Me.cmdTPI)
        Me.Controls.Add(Me.LblTelterixSite)
        Me.Controls.Add(Me.lblAddress)
        Me.Controls.Add(Me.CmdVisit)
        Me.Controls.Add(Me.CmdContinue)
        Me.Controls.Add(Me.LblText)
        Me.Controls.Add(Me.LblEvalExpire)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(3, 22)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrialBelrivo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "GardaTia"
        CType(Me.picDeactivate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picContinue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picActivate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBuy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picClose, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picBuyUp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picCloseUp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picContinueUp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picActivateUp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picDeactivateUp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
