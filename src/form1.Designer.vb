Partial Class form1
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.  
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(form1))
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnDisconnect = New System.Windows.Forms.Button()
        Me.btnClearConsole = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnShDX100 = New System.Windows.Forms.Button()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.Callsign = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Country = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Continent = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Spotter = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Freq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.neu = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Band = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.mode = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Time = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Source = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.comment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.qrz = New System.Windows.Forms.DataGridViewLinkColumn()
        Me.qrzclick = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.summitref = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.summitname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.summitheight = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.summitpoints = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.parkref = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.parkname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.parkdivision = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.spotstate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.iotaref = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.iotaname = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.triggercomment = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.QSL = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SNR = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.WPM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btClearTable = New System.Windows.Forms.Button()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.btnPanel = New System.Windows.Forms.Panel()
        Me.LblCallsign = New System.Windows.Forms.Label()
        Me.pbDonate = New System.Windows.Forms.PictureBox()
        Me.btnSettings = New System.Windows.Forms.Button()
        Me.tray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.btnAbout = New System.Windows.Forms.Button()
        Me.rtOutput = New System.Windows.Forms.RichTextBox()
        Me.TimerReconnect = New System.Windows.Forms.Timer(Me.components)
        Me.btnExit = New System.Windows.Forms.Button()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.btnPanel.SuspendLayout()
        CType(Me.pbDonate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnConnect
        '
        Me.btnConnect.BackColor = System.Drawing.Color.YellowGreen
        Me.btnConnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnConnect.FlatAppearance.BorderSize = 0
        Me.btnConnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnConnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnConnect.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btnConnect.Location = New System.Drawing.Point(1, 1)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(76, 26)
        Me.btnConnect.TabIndex = 2
        Me.btnConnect.Text = "connect"
        Me.btnConnect.UseVisualStyleBackColor = False
        '
        'btnDisconnect
        '
        Me.btnDisconnect.BackColor = System.Drawing.Color.LightCoral
        Me.btnDisconnect.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnDisconnect.FlatAppearance.BorderSize = 0
        Me.btnDisconnect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnDisconnect.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDisconnect.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.btnDisconnect.Location = New System.Drawing.Point(78, 1)
        Me.btnDisconnect.Name = "btnDisconnect"
        Me.btnDisconnect.Size = New System.Drawing.Size(96, 26)
        Me.btnDisconnect.TabIndex = 4
        Me.btnDisconnect.Text = "disconnect"
        Me.btnDisconnect.UseVisualStyleBackColor = False
        '
        'btnClearConsole
        '
        Me.btnClearConsole.BackColor = System.Drawing.Color.Gray
        Me.btnClearConsole.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnClearConsole.FlatAppearance.BorderSize = 0
        Me.btnClearConsole.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnClearConsole.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClearConsole.ForeColor = System.Drawing.Color.LightGray
        Me.btnClearConsole.Location = New System.Drawing.Point(175, 1)
        Me.btnClearConsole.Name = "btnClearConsole"
        Me.btnClearConsole.Size = New System.Drawing.Size(57, 26)
        Me.btnClearConsole.TabIndex = 5
        Me.btnClearConsole.Text = "Clear"
        Me.btnClearConsole.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.Lime
        Me.btnOK.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(3, 7)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(90, 26)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnShDX100
        '
        Me.btnShDX100.BackColor = System.Drawing.Color.Gray
        Me.btnShDX100.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnShDX100.FlatAppearance.BorderSize = 0
        Me.btnShDX100.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnShDX100.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShDX100.ForeColor = System.Drawing.Color.LightGray
        Me.btnShDX100.Location = New System.Drawing.Point(233, 1)
        Me.btnShDX100.Name = "btnShDX100"
        Me.btnShDX100.Size = New System.Drawing.Size(85, 26)
        Me.btnShDX100.TabIndex = 11
        Me.btnShDX100.Text = "sh/dx 100"
        Me.btnShDX100.UseVisualStyleBackColor = False
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToOrderColumns = True
        Me.DataGridView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridView1.BackgroundColor = System.Drawing.Color.Black
        Me.DataGridView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Callsign, Me.Country, Me.Continent, Me.Spotter, Me.Freq, Me.neu, Me.Band, Me.mode, Me.Time, Me.Source, Me.comment, Me.qrz, Me.qrzclick, Me.summitref, Me.summitname, Me.summitheight, Me.summitpoints, Me.parkref, Me.parkname, Me.parkdivision, Me.spotstate, Me.iotaref, Me.iotaname, Me.triggercomment, Me.QSL, Me.SNR, Me.WPM})
        Me.DataGridView1.EnableHeadersVisualStyles = False
        Me.DataGridView1.GridColor = System.Drawing.Color.Black
        Me.DataGridView1.Location = New System.Drawing.Point(0, 126)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.DataGridView1.Size = New System.Drawing.Size(628, 217)
        Me.DataGridView1.TabIndex = 14
        Me.DataGridView1.Visible = False
        '
        'Callsign
        '
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.Color.Transparent
        Me.Callsign.DefaultCellStyle = DataGridViewCellStyle1
        Me.Callsign.HeaderText = "Callsign"
        Me.Callsign.Name = "Callsign"
        Me.Callsign.ToolTipText = "click here to show in qrz.com"
        Me.Callsign.Width = 5
        '
        'Country
        '
        Me.Country.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Country.HeaderText = "Country"
        Me.Country.Name = "Country"
        Me.Country.Width = 5
        '
        'Continent
        '
        Me.Continent.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Continent.HeaderText = "Cont"
        Me.Continent.Name = "Continent"
        Me.Continent.Width = 5
        '
        'Spotter
        '
        Me.Spotter.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Spotter.HeaderText = "Spotter"
        Me.Spotter.Name = "Spotter"
        Me.Spotter.Width = 5
        '
        'Freq
        '
        Me.Freq.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Freq.HeaderText = "Freq"
        Me.Freq.Name = "Freq"
        Me.Freq.Width = 5
        '
        'neu
        '
        Me.neu.HeaderText = "neu"
        Me.neu.Name = "neu"
        Me.neu.Visible = False
        Me.neu.Width = 5
        '
        'Band
        '
        Me.Band.HeaderText = "Band"
        Me.Band.Name = "Band"
        Me.Band.Width = 5
        '
        'mode
        '
        Me.mode.HeaderText = "Mode"
        Me.mode.Name = "mode"
        Me.mode.Width = 5
        '
        'Time
        '
        Me.Time.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Time.HeaderText = "Time"
        Me.Time.Name = "Time"
        Me.Time.Width = 5
        '
        'Source
        '
        Me.Source.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.Source.HeaderText = "Source"
        Me.Source.Name = "Source"
        Me.Source.Width = 5
        '
        'comment
        '
        Me.comment.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.comment.HeaderText = "Comment"
        Me.comment.Name = "comment"
        Me.comment.Width = 5
        '
        'qrz
        '
        Me.qrz.HeaderText = "qrz"
        Me.qrz.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.qrz.Name = "qrz"
        Me.qrz.Visible = False
        Me.qrz.VisitedLinkColor = System.Drawing.Color.White
        Me.qrz.Width = 5
        '
        'qrzclick
        '
        Me.qrzclick.HeaderText = "QRZ"
        Me.qrzclick.Name = "qrzclick"
        Me.qrzclick.ToolTipText = "click to open in qrz.com"
        Me.qrzclick.Visible = False
        Me.qrzclick.Width = 5
        '
        'summitref
        '
        Me.summitref.HeaderText = "SOTA Ref"
        Me.summitref.Name = "summitref"
        '
        'summitname
        '
        Me.summitname.HeaderText = "SOTA Name"
        Me.summitname.Name = "summitname"
        '
        'summitheight
        '
        Me.summitheight.HeaderText = "SOTA Height"
        Me.summitheight.Name = "summitheight"
        '
        'summitpoints
        '
        Me.summitpoints.HeaderText = "SOTA Pts"
        Me.summitpoints.Name = "summitpoints"
        '
        'parkref
        '
        Me.parkref.HeaderText = "Park Ref"
        Me.parkref.Name = "parkref"
        '
        'parkname
        '
        Me.parkname.HeaderText = "Park Name"
        Me.parkname.Name = "parkname"
        '
        'parkdivision
        '
        Me.parkdivision.HeaderText = "Park Division"
        Me.parkdivision.Name = "parkdivision"
        Me.parkdivision.Visible = False
        '
        'spotstate
        '
        Me.spotstate.HeaderText = "State"
        Me.spotstate.Name = "spotstate"
        Me.spotstate.Visible = False
        '
        'iotaref
        '
        Me.iotaref.HeaderText = "IOTA Ref"
        Me.iotaref.Name = "iotaref"
        Me.iotaref.Visible = False
        '
        'iotaname
        '
        Me.iotaname.HeaderText = "IOTA Name"
        Me.iotaname.Name = "iotaname"
        Me.iotaname.Visible = False
        '
        'triggercomment
        '
        Me.triggercomment.HeaderText = "Trigger Comment"
        Me.triggercomment.Name = "triggercomment"
        Me.triggercomment.Visible = False
        '
        'QSL
        '
        Me.QSL.HeaderText = "QSL"
        Me.QSL.Name = "QSL"
        '
        'SNR
        '
        Me.SNR.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.SNR.HeaderText = "SNR"
        Me.SNR.MinimumWidth = 45
        Me.SNR.Name = "SNR"
        Me.SNR.Width = 45
        '
        'WPM
        '
        Me.WPM.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader
        Me.WPM.HeaderText = "WPM"
        Me.WPM.MinimumWidth = 45
        Me.WPM.Name = "WPM"
        Me.WPM.Width = 45
        '
        'btClearTable
        '
        Me.btClearTable.BackColor = System.Drawing.Color.Gainsboro
        Me.btClearTable.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btClearTable.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btClearTable.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btClearTable.Location = New System.Drawing.Point(99, 7)
        Me.btClearTable.Name = "btClearTable"
        Me.btClearTable.Size = New System.Drawing.Size(75, 26)
        Me.btClearTable.TabIndex = 15
        Me.btClearTable.Text = "clear"
        Me.btClearTable.UseVisualStyleBackColor = False
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "Hamalert"
        '
        'btnPanel
        '
        Me.btnPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPanel.BackColor = System.Drawing.Color.Black
        Me.btnPanel.Controls.Add(Me.LblCallsign)
        Me.btnPanel.Controls.Add(Me.pbDonate)
        Me.btnPanel.Controls.Add(Me.btnOK)
        Me.btnPanel.Controls.Add(Me.btClearTable)
        Me.btnPanel.Location = New System.Drawing.Point(0, 344)
        Me.btnPanel.Name = "btnPanel"
        Me.btnPanel.Size = New System.Drawing.Size(628, 40)
        Me.btnPanel.TabIndex = 16
        '
        'LblCallsign
        '
        Me.LblCallsign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblCallsign.BackColor = System.Drawing.Color.Transparent
        Me.LblCallsign.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCallsign.ForeColor = System.Drawing.Color.Coral
        Me.LblCallsign.Location = New System.Drawing.Point(199, 11)
        Me.LblCallsign.Name = "LblCallsign"
        Me.LblCallsign.Size = New System.Drawing.Size(183, 23)
        Me.LblCallsign.TabIndex = 143
        Me.LblCallsign.Text = "Label1"
        Me.LblCallsign.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.LblCallsign.Visible = False
        '
        'pbDonate
        '
        Me.pbDonate.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbDonate.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbDonate.Image = CType(resources.GetObject("pbDonate.Image"), System.Drawing.Image)
        Me.pbDonate.Location = New System.Drawing.Point(192, 9)
        Me.pbDonate.Name = "pbDonate"
        Me.pbDonate.Size = New System.Drawing.Size(217, 22)
        Me.pbDonate.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pbDonate.TabIndex = 142
        Me.pbDonate.TabStop = False
        '
        'btnSettings
        '
        Me.btnSettings.BackColor = System.Drawing.Color.Gray
        Me.btnSettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSettings.FlatAppearance.BorderSize = 0
        Me.btnSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSettings.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnSettings.ForeColor = System.Drawing.Color.LightGray
        Me.btnSettings.Location = New System.Drawing.Point(319, 1)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.Size = New System.Drawing.Size(69, 26)
        Me.btnSettings.TabIndex = 17
        Me.btnSettings.Text = "Settings"
        Me.btnSettings.UseVisualStyleBackColor = False
        '
        'tray
        '
        Me.tray.Icon = CType(resources.GetObject("tray.Icon"), System.Drawing.Icon)
        Me.tray.Text = "HamAlert Cluster"
        '
        'btnAbout
        '
        Me.btnAbout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAbout.BackColor = System.Drawing.Color.Gray
        Me.btnAbout.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnAbout.FlatAppearance.BorderSize = 0
        Me.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAbout.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAbout.ForeColor = System.Drawing.Color.LightGray
        Me.btnAbout.Location = New System.Drawing.Point(572, 1)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(56, 26)
        Me.btnAbout.TabIndex = 18
        Me.btnAbout.Text = "About"
        Me.btnAbout.UseVisualStyleBackColor = False
        '
        'rtOutput
        '
        Me.rtOutput.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.rtOutput.BackColor = System.Drawing.Color.DarkSlateGray
        Me.rtOutput.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtOutput.Font = New System.Drawing.Font("Consolas", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtOutput.Location = New System.Drawing.Point(0, 29)
        Me.rtOutput.Name = "rtOutput"
        Me.rtOutput.Size = New System.Drawing.Size(628, 96)
        Me.rtOutput.TabIndex = 19
        Me.rtOutput.Text = ""
        '
        'TimerReconnect
        '
        Me.TimerReconnect.Interval = 5000
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.Color.Gray
        Me.btnExit.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnExit.FlatAppearance.BorderSize = 0
        Me.btnExit.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnExit.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnExit.ForeColor = System.Drawing.Color.LightGray
        Me.btnExit.Location = New System.Drawing.Point(389, 1)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.Size = New System.Drawing.Size(55, 26)
        Me.btnExit.TabIndex = 20
        Me.btnExit.Text = "Exit"
        Me.btnExit.UseVisualStyleBackColor = False
        '
        'form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(629, 384)
        Me.Controls.Add(Me.btnExit)
        Me.Controls.Add(Me.rtOutput)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.btnSettings)
        Me.Controls.Add(Me.DataGridView1)
        Me.Controls.Add(Me.btnShDX100)
        Me.Controls.Add(Me.btnClearConsole)
        Me.Controls.Add(Me.btnDisconnect)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.btnPanel)
        Me.DoubleBuffered = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(550, 320)
        Me.Name = "form1"
        Me.ShowInTaskbar = False
        Me.Text = "HamAlert Cluster Client by ZENRIDOR"
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.btnPanel.ResumeLayout(False)
        CType(Me.pbDonate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnDisconnect As System.Windows.Forms.Button
    Friend WithEvents btnClearConsole As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnShDX100 As System.Windows.Forms.Button
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents btClearTable As System.Windows.Forms.Button
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents btnPanel As System.Windows.Forms.Panel
    Friend WithEvents btnSettings As Button
End Class
