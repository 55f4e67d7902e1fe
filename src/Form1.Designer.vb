<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmSaveTranscript = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmSettings = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmTstSvrConn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.itmExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmFont = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmBackgroundColor = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmShowUserIDs = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmBlockPrivateMessages = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmMessageTimestampsOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmPlaySounds = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.itmAbout = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lstPeople = New System.Windows.Forms.ListView()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenPrivateChatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IgnoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowIPToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnSend = New System.Windows.Forms.Button()
        Me.txtSend = New System.Windows.Forms.TextBox()
        Me.txtChat = New System.Windows.Forms.RichTextBox()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.tsbLogon = New System.Windows.Forms.ToolStripButton()
        Me.tsbAFK = New System.Windows.Forms.ToolStripButton()
        Me.tsbCreateChatRoom = New System.Windows.Forms.ToolStripButton()
        Me.tsbJoinChatRoom = New System.Windows.Forms.ToolStripButton()
        Me.tsbViewScrollback = New System.Windows.Forms.ToolStripButton()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.lblMyIP = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblMyPort = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblTimeOnline = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.FontDialog1 = New System.Windows.Forms.FontDialog()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.OptionsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(808, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itmSaveTranscript, Me.itmSettings, Me.itmTstSvrConn, Me.ToolStripMenuItem1, Me.itmExit})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(35, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'itmSaveTranscript
        '
        Me.itmSaveTranscript.Name = "itmSaveTranscript"
        Me.itmSaveTranscript.Size = New System.Drawing.Size(198, 22)
        Me.itmSaveTranscript.Text = "Save Transcript"
        '
        'itmSettings
        '
        Me.itmSettings.Name = "itmSettings"
        Me.itmSettings.Size = New System.Drawing.Size(198, 22)
        Me.itmSettings.Text = "Settings"
        '
        'itmTstSvrConn
        '
        Me.itmTstSvrConn.Name = "itmTstSvrConn"
        Me.itmTstSvrConn.Size = New System.Drawing.Size(198, 22)
        Me.itmTstSvrConn.Text = "Test Server Connection"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(195, 6)
        '
        'itmExit
        '
        Me.itmExit.Name = "itmExit"
        Me.itmExit.Size = New System.Drawing.Size(198, 22)
        Me.itmExit.Text = "Exit"
        '
        'EditToolStripMenuItem
        '
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itmFont, Me.itmBackgroundColor})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.EditToolStripMenuItem.Text = "Edit"
        '
        'itmFont
        '
        Me.itmFont.Name = "itmFont"
        Me.itmFont.Size = New System.Drawing.Size(169, 22)
        Me.itmFont.Text = "Font"
        '
        'itmBackgroundColor
        '
        Me.itmBackgroundColor.Name = "itmBackgroundColor"
        Me.itmBackgroundColor.Size = New System.Drawing.Size(169, 22)
        Me.itmBackgroundColor.Text = "Background Color"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itmShowUserIDs, Me.itmBlockPrivateMessages, Me.itmMessageTimestampsOn, Me.itmPlaySounds})
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(56, 20)
        Me.OptionsToolStripMenuItem.Text = "Options"
        '
        'itmShowUserIDs
        '
        Me.itmShowUserIDs.Name = "itmShowUserIDs"
        Me.itmShowUserIDs.Size = New System.Drawing.Size(203, 22)
        Me.itmShowUserIDs.Text = "Show UserID's"
        '
        'itmBlockPrivateMessages
        '
        Me.itmBlockPrivateMessages.Name = "itmBlockPrivateMessages"
        Me.itmBlockPrivateMessages.Size = New System.Drawing.Size(203, 22)
        Me.itmBlockPrivateMessages.Text = "Block Private Messages"
        '
        'itmMessageTimestampsOn
        '
        Me.itmMessageTimestampsOn.Name = "itmMessageTimestampsOn"
        Me.itmMessageTimestampsOn.Size = New System.Drawing.Size(203, 22)
        Me.itmMessageTimestampsOn.Text = "Message Timestamps On"
        '
        'itmPlaySounds
        '
        Me.itmPlaySounds.Name = "itmPlaySounds"
        Me.itmPlaySounds.Size = New System.Drawing.Size(203, 22)
        Me.itmPlaySounds.Text = "Play Sounds"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.itmAbout})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(40, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'itmAbout
        '
        Me.itmAbout.Name = "itmAbout"
        Me.itmAbout.Size = New System.Drawing.Size(114, 22)
        Me.itmAbout.Text = "About"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.lstPeople)
        Me.GroupBox1.Location = New System.Drawing.Point(661, 52)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(135, 385)
        Me.GroupBox1.TabIndex = 1
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "People in Chat"
        '
        'lstPeople
        '
        Me.lstPeople.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstPeople.BackColor = System.Drawing.SystemColors.Control
        Me.lstPeople.ContextMenuStrip = Me.ContextMenuStrip1
        Me.lstPeople.FullRowSelect = True
        Me.lstPeople.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lstPeople.Location = New System.Drawing.Point(6, 19)
        Me.lstPeople.MultiSelect = False
        Me.lstPeople.Name = "lstPeople"
        Me.lstPeople.ShowItemToolTips = True
        Me.lstPeople.Size = New System.Drawing.Size(123, 360)
        Me.lstPeople.SmallImageList = Me.ImageList1
        Me.lstPeople.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lstPeople.TabIndex = 0
        Me.lstPeople.UseCompatibleStateImageBehavior = False
        Me.lstPeople.View = System.Windows.Forms.View.List
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenPrivateChatToolStripMenuItem, Me.IgnoreToolStripMenuItem, Me.PingToolStripMenuItem, Me.ShowIPToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(175, 92)
        '
        'OpenPrivateChatToolStripMenuItem
        '
        Me.OpenPrivateChatToolStripMenuItem.Name = "OpenPrivateChatToolStripMenuItem"
        Me.OpenPrivateChatToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.OpenPrivateChatToolStripMenuItem.Text = "Open Private Chat"
        '
        'IgnoreToolStripMenuItem
        '
        Me.IgnoreToolStripMenuItem.Name = "IgnoreToolStripMenuItem"
        Me.IgnoreToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.IgnoreToolStripMenuItem.Text = "Ignore"
        '
        'PingToolStripMenuItem
        '
        Me.PingToolStripMenuItem.Name = "PingToolStripMenuItem"
        Me.PingToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.PingToolStripMenuItem.Text = "Ping"
        '
        'ShowIPToolStripMenuItem
        '
        Me.ShowIPToolStripMenuItem.Name = "ShowIPToolStripMenuItem"
        Me.ShowIPToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.ShowIPToolStripMenuItem.Text = "Show IP"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Blue.gif")
        Me.ImageList1.Images.SetKeyName(1, "Green.gif")
        Me.ImageList1.Images.SetKeyName(2, "Lavendar.gif")
        Me.ImageList1.Images.SetKeyName(3, "LightBlue.gif")
        Me.ImageList1.Images.SetKeyName(4, "Red.gif")
        Me.ImageList1.Images.SetKeyName(5, "Yellow.gif")
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.Location = New System.Drawing.Point(580, 367)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Size = New System.Drawing.Size(75, 70)
        Me.btnSend.TabIndex = 2
        Me.btnSend.Text = "Send"
        Me.btnSend.UseVisualStyleBackColor = True
        '
        'txtSend
        '
        Me.txtSend.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSend.Location = New System.Drawing.Point(12, 367)
        Me.txtSend.Multiline = True
        Me.txtSend.Name = "txtSend"
        Me.txtSend.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSend.Size = New System.Drawing.Size(562, 70)
        Me.txtSend.TabIndex = 3
        '
        'txtChat
        '
        Me.txtChat.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtChat.BackColor = System.Drawing.SystemColors.Control
        Me.txtChat.Location = New System.Drawing.Point(12, 52)
        Me.txtChat.Name = "txtChat"
        Me.txtChat.ReadOnly = True
        Me.txtChat.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.Vertical
        Me.txtChat.Size = New System.Drawing.Size(643, 309)
        Me.txtChat.TabIndex = 4
        Me.txtChat.Text = ""
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbLogon, Me.tsbAFK, Me.tsbCreateChatRoom, Me.tsbJoinChatRoom, Me.tsbViewScrollback})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(808, 25)
        Me.ToolStrip1.TabIndex = 5
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'tsbLogon
        '
        Me.tsbLogon.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbLogon.Image = CType(resources.GetObject("tsbLogon.Image"), System.Drawing.Image)
        Me.tsbLogon.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbLogon.Name = "tsbLogon"
        Me.tsbLogon.Size = New System.Drawing.Size(40, 22)
        Me.tsbLogon.Text = "Logon"
        '
        'tsbAFK
        '
        Me.tsbAFK.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbAFK.Image = CType(resources.GetObject("tsbAFK.Image"), System.Drawing.Image)
        Me.tsbAFK.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbAFK.Name = "tsbAFK"
        Me.tsbAFK.Size = New System.Drawing.Size(38, 22)
        Me.tsbAFK.Text = "Away"
        Me.tsbAFK.ToolTipText = "Away From Keyboard"
        '
        'tsbCreateChatRoom
        '
        Me.tsbCreateChatRoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbCreateChatRoom.Image = CType(resources.GetObject("tsbCreateChatRoom.Image"), System.Drawing.Image)
        Me.tsbCreateChatRoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbCreateChatRoom.Name = "tsbCreateChatRoom"
        Me.tsbCreateChatRoom.Size = New System.Drawing.Size(100, 22)
        Me.tsbCreateChatRoom.Text = "Create Chat Room"
        '
        'tsbJoinChatRoom
        '
        Me.tsbJoinChatRoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbJoinChatRoom.Image = CType(resources.GetObject("tsbJoinChatRoom.Image"), System.Drawing.Image)
        Me.tsbJoinChatRoom.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbJoinChatRoom.Name = "tsbJoinChatRoom"
        Me.tsbJoinChatRoom.Size = New System.Drawing.Size(86, 22)
        Me.tsbJoinChatRoom.Text = "Join Chat Room"
        '
        'tsbViewScrollback
        '
        Me.tsbViewScrollback.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsbViewScrollback.Image = CType(resources.GetObject("tsbViewScrollback.Image"), System.Drawing.Image)
        Me.tsbViewScrollback.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbViewScrollback.Name = "tsbViewScrollback"
        Me.tsbViewScrollback.Size = New System.Drawing.Size(83, 22)
        Me.tsbViewScrollback.Text = "View Scrollback"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblMyIP, Me.lblMyPort, Me.lblTimeOnline})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 440)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.ShowItemToolTips = True
        Me.StatusStrip1.Size = New System.Drawing.Size(808, 22)
        Me.StatusStrip1.TabIndex = 6
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'lblMyIP
        '
        Me.lblMyIP.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Left) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblMyIP.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.lblMyIP.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblMyIP.Name = "lblMyIP"
        Me.lblMyIP.Size = New System.Drawing.Size(38, 17)
        Me.lblMyIP.Text = "My IP"
        Me.lblMyIP.ToolTipText = "My Local IP / Internet IP"
        '
        'lblMyPort
        '
        Me.lblMyPort.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Left) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblMyPort.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.lblMyPort.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblMyPort.Name = "lblMyPort"
        Me.lblMyPort.Size = New System.Drawing.Size(48, 17)
        Me.lblMyPort.Text = "My Port"
        Me.lblMyPort.ToolTipText = "This is the port i'm listening on for incoming messages."
        '
        'lblTimeOnline
        '
        Me.lblTimeOnline.BorderSides = CType((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Top Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Left) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
            Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.lblTimeOnline.BorderStyle = System.Windows.Forms.Border3DStyle.Bump
        Me.lblTimeOnline.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblTimeOnline.Name = "lblTimeOnline"
        Me.lblTimeOnline.Size = New System.Drawing.Size(26, 17)
        Me.lblTimeOnline.Text = "     "
        Me.lblTimeOnline.ToolTipText = "Time Logged In"
        '
        'FontDialog1
        '
        Me.FontDialog1.ShowColor = True
        Me.FontDialog1.ShowHelp = True
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(808, 462)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.txtSend)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.txtChat)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "ValbeRen Chat Client"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmSaveTranscript As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmSettings As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents itmExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmFont As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmBackgroundColor As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmShowUserIDs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmBlockPrivateMessages As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmMessageTimestampsOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmPlaySounds As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnSend As System.Windows.Forms.Button
    Friend WithEvents txtSend As System.Windows.Forms.TextBox
    Friend WithEvents txtChat As System.Windows.Forms.RichTextBox
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents tsbLogon As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbAFK As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbViewScrollback As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbCreateChatRoom As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbJoinChatRoom As System.Windows.Forms.ToolStripButton
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents OpenPrivateChatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents IgnoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmTstSvrConn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents lblMyIP As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblMyPort As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ColorDialog1 As System.Windows.Forms.ColorDialog
    Friend WithEvents FontDialog1 As System.Windows.Forms.FontDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents lblTimeOnline As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents itmAbout As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lstPeople As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ShowIPToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
