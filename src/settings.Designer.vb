<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class settings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(settings))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ebUser = New System.Windows.Forms.TextBox()
        Me.ebHostname = New System.Windows.Forms.TextBox()
        Me.ebPort = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ebPW = New System.Windows.Forms.TextBox()
        Me.cbDebug = New System.Windows.Forms.CheckBox()
        Me.cbBringToFront = New System.Windows.Forms.CheckBox()
        Me.cbStartMinimized = New System.Windows.Forms.CheckBox()
        Me.cbAutostart = New System.Windows.Forms.CheckBox()
        Me.cbDisableNotification = New System.Windows.Forms.CheckBox()
        Me.cbUseWindowNotification = New System.Windows.Forms.CheckBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.cbOnTop = New System.Windows.Forms.CheckBox()
        Me.cbUseUTC = New System.Windows.Forms.CheckBox()
        Me.btTestNotification = New System.Windows.Forms.Button()
        Me.btCancel = New System.Windows.Forms.Button()
        Me.cbDisableUpdate = New System.Windows.Forms.CheckBox()
        Me.cbMinimizeOnClose = New System.Windows.Forms.CheckBox()
        Me.cbShowInTaskbar = New System.Windows.Forms.CheckBox()
        Me.cbDisableFlashing = New System.Windows.Forms.CheckBox()
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog()
        Me.tbBGColor = New System.Windows.Forms.TextBox()
        Me.lblBGColor = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lbFGColor = New System.Windows.Forms.Label()
        Me.tbFGColor = New System.Windows.Forms.TextBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.cbDebugConsole = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.chkHideColumns = New System.Windows.Forms.CheckedListBox()
        Me.cbTimesortDesc = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ebFontsize = New System.Windows.Forms.NumericUpDown()
        Me.cbHideConsole = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cbDisableAlerting = New System.Windows.Forms.CheckBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.ebQRZpw = New System.Windows.Forms.TextBox()
        Me.ebQRZuser = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.cbQRZignore = New System.Windows.Forms.CheckBox()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.cbDisableFreqCheck = New System.Windows.Forms.CheckBox()
        Me.cbSendShDxAfterStartup = New System.Windows.Forms.CheckBox()
        Me.lblPurgeSpots = New System.Windows.Forms.Label()
        Me.nudPurgeSpotsHours = New System.Windows.Forms.NumericUpDown()
        Me.lblPurgeStatus = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.ebFontsize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        CType(Me.nudPurgeSpotsHours, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label1.Location = New System.Drawing.Point(9, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 17)
        Me.Label1.TabIndex = 99
        Me.Label1.Text = "Ham-Alert User"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label2.Location = New System.Drawing.Point(9, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(135, 17)
        Me.Label2.TabIndex = 99
        Me.Label2.Text = "Ham-Alert password"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label3.Location = New System.Drawing.Point(9, 83)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 17)
        Me.Label3.TabIndex = 99
        Me.Label3.Text = "Hostname"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label4.Location = New System.Drawing.Point(10, 110)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 17)
        Me.Label4.TabIndex = 99
        Me.Label4.Text = "Port"
        '
        'ebUser
        '
        Me.ebUser.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ebUser.Location = New System.Drawing.Point(154, 22)
        Me.ebUser.Name = "ebUser"
        Me.ebUser.Size = New System.Drawing.Size(100, 23)
        Me.ebUser.TabIndex = 1
        '
        'ebHostname
        '
        Me.ebHostname.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ebHostname.Location = New System.Drawing.Point(154, 83)
        Me.ebHostname.Name = "ebHostname"
        Me.ebHostname.Size = New System.Drawing.Size(100, 23)
        Me.ebHostname.TabIndex = 3
        '
        'ebPort
        '
        Me.ebPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ebPort.Location = New System.Drawing.Point(154, 108)
        Me.ebPort.Name = "ebPort"
        Me.ebPort.Size = New System.Drawing.Size(100, 23)
        Me.ebPort.TabIndex = 4
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(451, 582)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(122, 23)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "save and close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ebPW
        '
        Me.ebPW.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ebPW.Location = New System.Drawing.Point(154, 47)
        Me.ebPW.Name = "ebPW"
        Me.ebPW.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ebPW.Size = New System.Drawing.Size(100, 23)
        Me.ebPW.TabIndex = 2
        '
        'cbDebug
        '
        Me.cbDebug.AutoSize = True
        Me.cbDebug.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDebug.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDebug.Location = New System.Drawing.Point(23, 100)
        Me.cbDebug.Name = "cbDebug"
        Me.cbDebug.Size = New System.Drawing.Size(134, 21)
        Me.cbDebug.TabIndex = 17
        Me.cbDebug.Text = "create debug log"
        Me.cbDebug.UseVisualStyleBackColor = True
        '
        'cbBringToFront
        '
        Me.cbBringToFront.AutoSize = True
        Me.cbBringToFront.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbBringToFront.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbBringToFront.Location = New System.Drawing.Point(6, 73)
        Me.cbBringToFront.Name = "cbBringToFront"
        Me.cbBringToFront.Size = New System.Drawing.Size(161, 21)
        Me.cbBringToFront.TabIndex = 7
        Me.cbBringToFront.Text = "Bring to front on alert"
        Me.cbBringToFront.UseVisualStyleBackColor = True
        '
        'cbStartMinimized
        '
        Me.cbStartMinimized.AutoSize = True
        Me.cbStartMinimized.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbStartMinimized.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbStartMinimized.Location = New System.Drawing.Point(23, 46)
        Me.cbStartMinimized.Name = "cbStartMinimized"
        Me.cbStartMinimized.Size = New System.Drawing.Size(121, 21)
        Me.cbStartMinimized.TabIndex = 15
        Me.cbStartMinimized.Text = "start minimized"
        Me.cbStartMinimized.UseVisualStyleBackColor = True
        '
        'cbAutostart
        '
        Me.cbAutostart.AutoSize = True
        Me.cbAutostart.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbAutostart.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbAutostart.Location = New System.Drawing.Point(23, 19)
        Me.cbAutostart.Name = "cbAutostart"
        Me.cbAutostart.Size = New System.Drawing.Size(171, 21)
        Me.cbAutostart.TabIndex = 14
        Me.cbAutostart.Text = "autostart with Windows"
        Me.cbAutostart.UseVisualStyleBackColor = True
        '
        'cbDisableNotification
        '
        Me.cbDisableNotification.AutoSize = True
        Me.cbDisableNotification.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisableNotification.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDisableNotification.Location = New System.Drawing.Point(6, 127)
        Me.cbDisableNotification.Name = "cbDisableNotification"
        Me.cbDisableNotification.Size = New System.Drawing.Size(172, 21)
        Me.cbDisableNotification.TabIndex = 9
        Me.cbDisableNotification.Text = "disable tray notification"
        Me.cbDisableNotification.UseVisualStyleBackColor = True
        '
        'cbUseWindowNotification
        '
        Me.cbUseWindowNotification.AutoSize = True
        Me.cbUseWindowNotification.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUseWindowNotification.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbUseWindowNotification.Location = New System.Drawing.Point(6, 19)
        Me.cbUseWindowNotification.Name = "cbUseWindowNotification"
        Me.cbUseWindowNotification.Size = New System.Drawing.Size(171, 21)
        Me.cbUseWindowNotification.TabIndex = 5
        Me.cbUseWindowNotification.Text = "use window notification"
        Me.cbUseWindowNotification.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(391, 432)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(65, 23)
        Me.Button2.TabIndex = 103
        Me.Button2.Text = "Test"
        Me.Button2.UseVisualStyleBackColor = True
        Me.Button2.Visible = False
        '
        'cbOnTop
        '
        Me.cbOnTop.AutoSize = True
        Me.cbOnTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbOnTop.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbOnTop.Location = New System.Drawing.Point(28, 43)
        Me.cbOnTop.Name = "cbOnTop"
        Me.cbOnTop.Size = New System.Drawing.Size(113, 21)
        Me.cbOnTop.TabIndex = 6
        Me.cbOnTop.Text = "always on top"
        Me.cbOnTop.UseVisualStyleBackColor = True
        '
        'cbUseUTC
        '
        Me.cbUseUTC.AutoSize = True
        Me.cbUseUTC.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbUseUTC.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbUseUTC.Location = New System.Drawing.Point(18, 119)
        Me.cbUseUTC.Name = "cbUseUTC"
        Me.cbUseUTC.Size = New System.Drawing.Size(175, 21)
        Me.cbUseUTC.TabIndex = 20
        Me.cbUseUTC.Text = "use UTC for notification"
        Me.cbUseUTC.UseVisualStyleBackColor = True
        '
        'btTestNotification
        '
        Me.btTestNotification.Location = New System.Drawing.Point(318, 432)
        Me.btTestNotification.Name = "btTestNotification"
        Me.btTestNotification.Size = New System.Drawing.Size(65, 23)
        Me.btTestNotification.TabIndex = 106
        Me.btTestNotification.Text = "Test"
        Me.btTestNotification.UseVisualStyleBackColor = True
        Me.btTestNotification.Visible = False
        '
        'btCancel
        '
        Me.btCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btCancel.Location = New System.Drawing.Point(12, 582)
        Me.btCancel.Name = "btCancel"
        Me.btCancel.Size = New System.Drawing.Size(70, 23)
        Me.btCancel.TabIndex = 107
        Me.btCancel.Text = "cancel"
        Me.btCancel.UseVisualStyleBackColor = True
        '
        'cbDisableUpdate
        '
        Me.cbDisableUpdate.AutoSize = True
        Me.cbDisableUpdate.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisableUpdate.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDisableUpdate.Location = New System.Drawing.Point(23, 73)
        Me.cbDisableUpdate.Name = "cbDisableUpdate"
        Me.cbDisableUpdate.Size = New System.Drawing.Size(234, 21)
        Me.cbDisableUpdate.TabIndex = 16
        Me.cbDisableUpdate.Text = "disable check for update on start"
        Me.cbDisableUpdate.UseVisualStyleBackColor = True
        '
        'cbMinimizeOnClose
        '
        Me.cbMinimizeOnClose.AutoSize = True
        Me.cbMinimizeOnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbMinimizeOnClose.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbMinimizeOnClose.Location = New System.Drawing.Point(18, 92)
        Me.cbMinimizeOnClose.Name = "cbMinimizeOnClose"
        Me.cbMinimizeOnClose.Size = New System.Drawing.Size(182, 21)
        Me.cbMinimizeOnClose.TabIndex = 19
        Me.cbMinimizeOnClose.Text = "minimize to tray on close"
        Me.cbMinimizeOnClose.UseVisualStyleBackColor = True
        '
        'cbShowInTaskbar
        '
        Me.cbShowInTaskbar.AutoSize = True
        Me.cbShowInTaskbar.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbShowInTaskbar.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbShowInTaskbar.Location = New System.Drawing.Point(18, 19)
        Me.cbShowInTaskbar.Name = "cbShowInTaskbar"
        Me.cbShowInTaskbar.Size = New System.Drawing.Size(126, 21)
        Me.cbShowInTaskbar.TabIndex = 18
        Me.cbShowInTaskbar.Text = "show in taskbar"
        Me.cbShowInTaskbar.UseVisualStyleBackColor = True
        '
        'cbDisableFlashing
        '
        Me.cbDisableFlashing.AutoSize = True
        Me.cbDisableFlashing.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisableFlashing.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDisableFlashing.Location = New System.Drawing.Point(6, 100)
        Me.cbDisableFlashing.Name = "cbDisableFlashing"
        Me.cbDisableFlashing.Size = New System.Drawing.Size(125, 21)
        Me.cbDisableFlashing.TabIndex = 8
        Me.cbDisableFlashing.Text = "disable flashing"
        Me.cbDisableFlashing.UseVisualStyleBackColor = True
        '
        'tbBGColor
        '
        Me.tbBGColor.Location = New System.Drawing.Point(224, 56)
        Me.tbBGColor.Name = "tbBGColor"
        Me.tbBGColor.Size = New System.Drawing.Size(30, 20)
        Me.tbBGColor.TabIndex = 113
        Me.tbBGColor.Visible = False
        '
        'lblBGColor
        '
        Me.lblBGColor.BackColor = System.Drawing.Color.Red
        Me.lblBGColor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblBGColor.ForeColor = System.Drawing.Color.Red
        Me.lblBGColor.Location = New System.Drawing.Point(146, 43)
        Me.lblBGColor.Name = "lblBGColor"
        Me.lblBGColor.Size = New System.Drawing.Size(30, 15)
        Me.lblBGColor.TabIndex = 114
        Me.lblBGColor.Text = "Label5"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label5.Location = New System.Drawing.Point(16, 41)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(124, 17)
        Me.Label5.TabIndex = 115
        Me.Label5.Text = "BG color new alert"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label6.Location = New System.Drawing.Point(16, 69)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 17)
        Me.Label6.TabIndex = 116
        Me.Label6.Text = "color new alert"
        '
        'lbFGColor
        '
        Me.lbFGColor.BackColor = System.Drawing.Color.White
        Me.lbFGColor.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lbFGColor.ForeColor = System.Drawing.Color.White
        Me.lbFGColor.Location = New System.Drawing.Point(146, 69)
        Me.lbFGColor.Name = "lbFGColor"
        Me.lbFGColor.Size = New System.Drawing.Size(30, 15)
        Me.lbFGColor.TabIndex = 117
        Me.lbFGColor.Text = "Label5"
        '
        'tbFGColor
        '
        Me.tbFGColor.Location = New System.Drawing.Point(224, 89)
        Me.tbFGColor.Name = "tbFGColor"
        Me.tbFGColor.Size = New System.Drawing.Size(30, 20)
        Me.tbFGColor.TabIndex = 119
        Me.tbFGColor.Visible = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbDebugConsole)
        Me.GroupBox1.Controls.Add(Me.cbAutostart)
        Me.GroupBox1.Controls.Add(Me.cbStartMinimized)
        Me.GroupBox1.Controls.Add(Me.cbDisableUpdate)
        Me.GroupBox1.Controls.Add(Me.cbDebug)
        Me.GroupBox1.ForeColor = System.Drawing.Color.White
        Me.GroupBox1.Location = New System.Drawing.Point(295, 7)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(278, 144)
        Me.GroupBox1.TabIndex = 120
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Startup"
        '
        'cbDebugConsole
        '
        Me.cbDebugConsole.AutoSize = True
        Me.cbDebugConsole.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDebugConsole.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDebugConsole.Location = New System.Drawing.Point(53, 121)
        Me.cbDebugConsole.Name = "cbDebugConsole"
        Me.cbDebugConsole.Size = New System.Drawing.Size(120, 21)
        Me.cbDebugConsole.TabIndex = 18
        Me.cbDebugConsole.Text = "debug console"
        Me.cbDebugConsole.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.chkHideColumns)
        Me.GroupBox2.Controls.Add(Me.cbTimesortDesc)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label9)
        Me.GroupBox2.Controls.Add(Me.ebFontsize)
        Me.GroupBox2.Controls.Add(Me.cbHideConsole)
        Me.GroupBox2.Controls.Add(Me.cbShowInTaskbar)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.tbFGColor)
        Me.GroupBox2.Controls.Add(Me.cbMinimizeOnClose)
        Me.GroupBox2.Controls.Add(Me.tbBGColor)
        Me.GroupBox2.Controls.Add(Me.cbUseUTC)
        Me.GroupBox2.Controls.Add(Me.lbFGColor)
        Me.GroupBox2.Controls.Add(Me.lblBGColor)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.ForeColor = System.Drawing.Color.White
        Me.GroupBox2.Location = New System.Drawing.Point(295, 150)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(278, 426)
        Me.GroupBox2.TabIndex = 121
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "User Interface"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label11.Location = New System.Drawing.Point(28, 234)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(83, 17)
        Me.Label11.TabIndex = 124
        Me.Label11.Text = "hide colums"
        '
        'chkHideColumns
        '
        Me.chkHideColumns.BackColor = System.Drawing.Color.Black
        Me.chkHideColumns.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.chkHideColumns.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkHideColumns.ForeColor = System.Drawing.Color.White
        Me.chkHideColumns.FormattingEnabled = True
        Me.chkHideColumns.Location = New System.Drawing.Point(119, 234)
        Me.chkHideColumns.Name = "chkHideColumns"
        Me.chkHideColumns.Size = New System.Drawing.Size(120, 165)
        Me.chkHideColumns.TabIndex = 123
        '
        'cbTimesortDesc
        '
        Me.cbTimesortDesc.AutoSize = True
        Me.cbTimesortDesc.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbTimesortDesc.Location = New System.Drawing.Point(18, 207)
        Me.cbTimesortDesc.Name = "cbTimesortDesc"
        Me.cbTimesortDesc.Size = New System.Drawing.Size(163, 21)
        Me.cbTimesortDesc.TabIndex = 23
        Me.cbTimesortDesc.Text = "Time sort descending"
        Me.cbTimesortDesc.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label10.Location = New System.Drawing.Point(163, 176)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(81, 17)
        Me.Label10.TabIndex = 122
        Me.Label10.Text = "(default 12)"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Gainsboro
        Me.Label9.Location = New System.Drawing.Point(16, 176)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(93, 17)
        Me.Label9.TabIndex = 100
        Me.Label9.Text = "Fontsize data"
        '
        'ebFontsize
        '
        Me.ebFontsize.Location = New System.Drawing.Point(118, 176)
        Me.ebFontsize.Maximum = New Decimal(New Integer() {20, 0, 0, 0})
        Me.ebFontsize.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.ebFontsize.Name = "ebFontsize"
        Me.ebFontsize.Size = New System.Drawing.Size(39, 20)
        Me.ebFontsize.TabIndex = 22
        Me.ebFontsize.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'cbHideConsole
        '
        Me.cbHideConsole.AutoSize = True
        Me.cbHideConsole.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbHideConsole.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbHideConsole.Location = New System.Drawing.Point(18, 146)
        Me.cbHideConsole.Name = "cbHideConsole"
        Me.cbHideConsole.Size = New System.Drawing.Size(151, 21)
        Me.cbHideConsole.TabIndex = 21
        Me.cbHideConsole.Text = "hide console output"
        Me.cbHideConsole.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbDisableAlerting)
        Me.GroupBox3.Controls.Add(Me.cbUseWindowNotification)
        Me.GroupBox3.Controls.Add(Me.cbOnTop)
        Me.GroupBox3.Controls.Add(Me.cbBringToFront)
        Me.GroupBox3.Controls.Add(Me.cbDisableFlashing)
        Me.GroupBox3.Controls.Add(Me.cbDisableNotification)
        Me.GroupBox3.ForeColor = System.Drawing.Color.White
        Me.GroupBox3.Location = New System.Drawing.Point(12, 150)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(278, 187)
        Me.GroupBox3.TabIndex = 122
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Alert settings"
        '
        'cbDisableAlerting
        '
        Me.cbDisableAlerting.AutoSize = True
        Me.cbDisableAlerting.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDisableAlerting.ForeColor = System.Drawing.Color.Gainsboro
        Me.cbDisableAlerting.Location = New System.Drawing.Point(6, 154)
        Me.cbDisableAlerting.Name = "cbDisableAlerting"
        Me.cbDisableAlerting.Size = New System.Drawing.Size(123, 21)
        Me.cbDisableAlerting.TabIndex = 10
        Me.cbDisableAlerting.Text = "disable alerting"
        Me.cbDisableAlerting.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label1)
        Me.GroupBox4.Controls.Add(Me.Label2)
        Me.GroupBox4.Controls.Add(Me.Label3)
        Me.GroupBox4.Controls.Add(Me.Label4)
        Me.GroupBox4.Controls.Add(Me.ebUser)
        Me.GroupBox4.Controls.Add(Me.ebHostname)
        Me.GroupBox4.Controls.Add(Me.ebPort)
        Me.GroupBox4.Controls.Add(Me.ebPW)
        Me.GroupBox4.ForeColor = System.Drawing.Color.White
        Me.GroupBox4.Location = New System.Drawing.Point(12, 7)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(278, 144)
        Me.GroupBox4.TabIndex = 123
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Communication"
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.ebQRZpw)
        Me.GroupBox5.Controls.Add(Me.ebQRZuser)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.cbQRZignore)
        Me.GroupBox5.ForeColor = System.Drawing.Color.White
        Me.GroupBox5.Location = New System.Drawing.Point(12, 337)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(278, 100)
        Me.GroupBox5.TabIndex = 124
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "QRZ.com"
        '
        'ebQRZpw
        '
        Me.ebQRZpw.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ebQRZpw.Location = New System.Drawing.Point(120, 68)
        Me.ebQRZpw.Name = "ebQRZpw"
        Me.ebQRZpw.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.ebQRZpw.Size = New System.Drawing.Size(100, 23)
        Me.ebQRZpw.TabIndex = 13
        '
        'ebQRZuser
        '
        Me.ebQRZuser.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ebQRZuser.Location = New System.Drawing.Point(120, 39)
        Me.ebQRZuser.Name = "ebQRZuser"
        Me.ebQRZuser.Size = New System.Drawing.Size(100, 23)
        Me.ebQRZuser.TabIndex = 12
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(6, 73)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(101, 13)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "QRZ.com password"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 44)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(76, 13)
        Me.Label7.TabIndex = 1
        Me.Label7.Text = "QRZ.com user"
        '
        'cbQRZignore
        '
        Me.cbQRZignore.AutoSize = True
        Me.cbQRZignore.Location = New System.Drawing.Point(7, 19)
        Me.cbQRZignore.Name = "cbQRZignore"
        Me.cbQRZignore.Size = New System.Drawing.Size(148, 17)
        Me.cbQRZignore.TabIndex = 11
        Me.cbQRZignore.Text = "ignore, if not on QRZ.com"
        Me.cbQRZignore.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.lblPurgeStatus)
        Me.GroupBox6.Controls.Add(Me.nudPurgeSpotsHours)
        Me.GroupBox6.Controls.Add(Me.lblPurgeSpots)
        Me.GroupBox6.Controls.Add(Me.cbSendShDxAfterStartup)
        Me.GroupBox6.Controls.Add(Me.cbDisableFreqCheck)
        Me.GroupBox6.ForeColor = System.Drawing.Color.White
        Me.GroupBox6.Location = New System.Drawing.Point(12, 443)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(278, 133)
        Me.GroupBox6.TabIndex = 125
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Misc"
        '
        'cbDisableFreqCheck
        '
        Me.cbDisableFreqCheck.AutoSize = True
        Me.cbDisableFreqCheck.Location = New System.Drawing.Point(7, 19)
        Me.cbDisableFreqCheck.Name = "cbDisableFreqCheck"
        Me.cbDisableFreqCheck.Size = New System.Drawing.Size(213, 17)
        Me.cbDisableFreqCheck.TabIndex = 11
        Me.cbDisableFreqCheck.Text = "disable frequency check on same spots"
        Me.cbDisableFreqCheck.UseVisualStyleBackColor = True
        '
        'cbSendShDxAfterStartup
        '
        Me.cbSendShDxAfterStartup.AutoSize = True
        Me.cbSendShDxAfterStartup.Location = New System.Drawing.Point(7, 45)
        Me.cbSendShDxAfterStartup.Name = "cbSendShDxAfterStartup"
        Me.cbSendShDxAfterStartup.Size = New System.Drawing.Size(168, 17)
        Me.cbSendShDxAfterStartup.TabIndex = 12
        Me.cbSendShDxAfterStartup.Text = "send sh/dx 100 after startup"
        Me.cbSendShDxAfterStartup.UseVisualStyleBackColor = True
        '
        'lblPurgeSpots
        '
        Me.lblPurgeSpots.AutoSize = True
        Me.lblPurgeSpots.Location = New System.Drawing.Point(7, 75)
        Me.lblPurgeSpots.Name = "lblPurgeSpots"
        Me.lblPurgeSpots.Size = New System.Drawing.Size(91, 13)
        Me.lblPurgeSpots.TabIndex = 13
        Me.lblPurgeSpots.Text = "purge spots after"
        '
        'nudPurgeSpotsHours
        '
        Me.nudPurgeSpotsHours.Location = New System.Drawing.Point(104, 72)
        Me.nudPurgeSpotsHours.Maximum = New Decimal(New Integer() {72, 0, 0, 0})
        Me.nudPurgeSpotsHours.Name = "nudPurgeSpotsHours"
        Me.nudPurgeSpotsHours.Size = New System.Drawing.Size(44, 20)
        Me.nudPurgeSpotsHours.TabIndex = 14
        '
        'lblPurgeStatus
        '
        Me.lblPurgeStatus.AutoSize = True
        Me.lblPurgeStatus.Location = New System.Drawing.Point(154, 75)
        Me.lblPurgeStatus.Name = "lblPurgeStatus"
        Me.lblPurgeStatus.Size = New System.Drawing.Size(50, 13)
        Me.lblPurgeStatus.TabIndex = 15
        Me.lblPurgeStatus.Text = "no purge"
        '
        'settings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.Black
        Me.ClientSize = New System.Drawing.Size(584, 617)
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btCancel)
        Me.Controls.Add(Me.btTestNotification)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "settings"
        Me.Text = "Settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.ebFontsize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        CType(Me.nudPurgeSpotsHours, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents ebUser As TextBox
    Friend WithEvents ebHostname As TextBox
    Friend WithEvents ebPort As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents ebPW As TextBox
    Friend WithEvents cbDebug As CheckBox
    Friend WithEvents cbBringToFront As CheckBox
    Friend WithEvents cbStartMinimized As CheckBox
    Friend WithEvents cbAutostart As CheckBox
    Friend WithEvents cbDisableNotification As CheckBox
    Friend WithEvents cbUseWindowNotification As CheckBox
    Friend WithEvents Button2 As Button
    Friend WithEvents cbOnTop As CheckBox
    Friend WithEvents cbUseUTC As CheckBox
    Friend WithEvents btTestNotification As Button
    Friend WithEvents btCancel As Button
    Friend WithEvents cbDisableUpdate As CheckBox
    Friend WithEvents cbMinimizeOnClose As CheckBox
    Friend WithEvents cbShowInTaskbar As CheckBox
    Friend WithEvents cbDisableFlashing As CheckBox
    Friend WithEvents ColorDialog1 As ColorDialog
    Friend WithEvents tbBGColor As TextBox
    Friend WithEvents lblBGColor As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents lbFGColor As Label
    Friend WithEvents tbFGColor As TextBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents cbDisableAlerting As CheckBox
    Friend WithEvents cbHideConsole As CheckBox
    Friend WithEvents GroupBox5 As GroupBox
    Friend WithEvents ebQRZpw As TextBox
    Friend WithEvents ebQRZuser As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents cbQRZignore As CheckBox
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents ebFontsize As NumericUpDown
    Friend WithEvents cbTimesortDesc As CheckBox
    Friend WithEvents cbDebugConsole As CheckBox
    Friend WithEvents chkHideColumns As CheckedListBox
    Friend WithEvents Label11 As Label
    Friend WithEvents GroupBox6 As GroupBox
    Friend WithEvents cbDisableFreqCheck As CheckBox
    Friend WithEvents cbSendShDxAfterStartup As CheckBox
    Friend WithEvents lblPurgeSpots As Label
    Friend WithEvents nudPurgeSpotsHours As NumericUpDown
    Friend WithEvents lblPurgeStatus As Label
End Class
