<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DRAREBEXInterface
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DRAREBEXInterface))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.tabDRAREBEXFile = New System.Windows.Forms.TabControl
        Me._DRAREBEX = New System.Windows.Forms.TabPage
        Me.txtDRAREBEX_DaysPriortoArrival = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.txtDRAREBEX_Message = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.txtDRAREBEX_PartnerName = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtDRAREBEX_Version = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtDRAREBEX_Name = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtDRAREBEX_ShopID = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtDRAREBEX_ShopName = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me._File = New System.Windows.Forms.TabPage
        Me.tabFile_ServerFrequency = New System.Windows.Forms.TabControl
        Me._Server = New System.Windows.Forms.TabPage
        Me.txtFile_Server_Password = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.txtFile_Server_UserName = New System.Windows.Forms.TextBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.cmdTestServerConnection = New System.Windows.Forms.Button
        Me.cmdOutputFileLocation = New System.Windows.Forms.Button
        Me.txtFile_Server_OutputFileLocation = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtFile_Server_DatabaseName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtFile_Server_ServerName = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me._Frequency = New System.Windows.Forms.TabPage
        Me.cmdSendDRAREBEXFileNow = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtFile_Frequency_SendFileEveryXMinutes = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.cmdSaveSettings = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cmdStopService = New System.Windows.Forms.Button
        Me.cmdStartService = New System.Windows.Forms.Button
        Me.fbdOutputFileLocation = New System.Windows.Forms.FolderBrowserDialog
        Me.scELRITOR_Service = New System.ServiceProcess.ServiceController
        Me.niDRAREBEXInterface = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.cmsDRAREBEXInterface = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.Request = New System.Windows.Forms.ToolStripMenuItem
        Me.Restore = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitInterface = New System.Windows.Forms.ToolStripMenuItem
        Me.GroupBox1.SuspendLayout()
        Me.tabDRAREBEXFile.SuspendLayout()
        Me._DRAREBEX.SuspendLayout()
        Me._File.SuspendLayout()
        Me.tabFile_ServerFrequency.SuspendLayout()
        Me._Server.SuspendLayout()
        Me._Frequency.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.cmsDRAREBEXInterface.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tabDRAREBEXFile)
        Me.GroupBox1.Controls.Add(Me.cmdSaveSettings)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(600, 258)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        '
        'tabDRAREBEXFile
        '
        Me.tabDRAREBEXFile.Controls.Add(Me._DRAREBEX)
        Me.tabDRAREBEXFile.Controls.Add(Me._File)
        Me.tabDRAREBEXFile.Location = New System.Drawing.Point(8, 17)
        Me.tabDRAREBEXFile.Name = "tabDRAREBEXFile"
        Me.tabDRAREBEXFile.SelectedIndex = 0
        Me.tabDRAREBEXFile.Size = New System.Drawing.Size(580, 201)
        Me.tabDRAREBEXFile.TabIndex = 1
        '
        '_DRAREBEX
        '
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_DaysPriortoArrival)
        Me._DRAREBEX.Controls.Add(Me.Label12)
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_Message)
        Me._DRAREBEX.Controls.Add(Me.Label11)
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_PartnerName)
        Me._DRAREBEX.Controls.Add(Me.Label10)
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_Version)
        Me._DRAREBEX.Controls.Add(Me.Label9)
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_Name)
        Me._DRAREBEX.Controls.Add(Me.Label8)
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_ShopID)
        Me._DRAREBEX.Controls.Add(Me.Label7)
        Me._DRAREBEX.Controls.Add(Me.txtDRAREBEX_ShopName)
        Me._DRAREBEX.Controls.Add(Me.Label6)
        Me._DRAREBEX.Location = New System.Drawing.Point(4, 22)
        Me._DRAREBEX.Name = "_DRAREBEX"
        Me._DRAREBEX.Padding = New System.Windows.Forms.Padding(3)
        Me._DRAREBEX.Size = New System.Drawing.Size(572, 175)
        Me._DRAREBEX.TabIndex = 0
        Me._DRAREBEX.Text = "DRAREBEX - SELLEVEL"
        Me._DRAREBEX.UseVisualStyleBackColor = True
        '
        'txtDRAREBEX_DaysPriortoArrival
        '
        Me.txtDRAREBEX_DaysPriortoArrival.Location = New System.Drawing.Point(121, 139)
        Me.txtDRAREBEX_DaysPriortoArrival.Name = "txtDRAREBEX_DaysPriortoArrival"
        Me.txtDRAREBEX_DaysPriortoArrival.Size = New System.Drawing.Size(32, 20)
        Me.txtDRAREBEX_DaysPriortoArrival.TabIndex = 13
        Me.txtDRAREBEX_DaysPriortoArrival.Text = "5"
        Me.txtDRAREBEX_DaysPriortoArrival.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(17, 142)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(99, 13)
        Me.Label12.TabIndex = 12
        Me.Label12.Text = "Days Prior to Arrival"
        '
        'txtDRAREBEX_Message
        '
        Me.txtDRAREBEX_Message.Location = New System.Drawing.Point(94, 110)
        Me.txtDRAREBEX_Message.Name = "txtDRAREBEX_Message"
        Me.txtDRAREBEX_Message.Size = New System.Drawing.Size(459, 20)
        Me.txtDRAREBEX_Message.TabIndex = 11
        Me.txtDRAREBEX_Message.Text = "PaintShopInterface"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(39, 113)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(50, 13)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "Message"
        '
        'txtDRAREBEX_PartnerName
        '
        Me.txtDRAREBEX_PartnerName.Location = New System.Drawing.Point(94, 78)
        Me.txtDRAREBEX_PartnerName.Name = "txtDRAREBEX_PartnerName"
        Me.txtDRAREBEX_PartnerName.Size = New System.Drawing.Size(203, 20)
        Me.txtDRAREBEX_PartnerName.TabIndex = 9
        Me.txtDRAREBEX_PartnerName.Text = "EltaLio Software AutoFocus"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(17, 81)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(72, 13)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Partner Name"
        '
        'txtDRAREBEX_Version
        '
        Me.txtDRAREBEX_Version.Location = New System.Drawing.Point(373, 46)
        Me.txtDRAREBEX_Version.Name = "txtDRAREBEX_Version"
        Me.txtDRAREBEX_Version.Size = New System.Drawing.Size(180, 20)
        Me.txtDRAREBEX_Version.TabIndex = 7
        Me.txtDRAREBEX_Version.Text = "1.2.0"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(325, 49)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(42, 13)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Version"
        '
        'txtDRAREBEX_Name
        '
        Me.txtDRAREBEX_Name.Location = New System.Drawing.Point(373, 14)
        Me.txtDRAREBEX_Name.Name = "txtDRAREBEX_Name"
        Me.txtDRAREBEX_Name.Size = New System.Drawing.Size(180, 20)
        Me.txtDRAREBEX_Name.TabIndex = 3
        Me.txtDRAREBEX_Name.Text = "DRAREBEX"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(332, 17)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(35, 13)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "Name"
        '
        'txtDRAREBEX_ShopID
        '
        Me.txtDRAREBEX_ShopID.Location = New System.Drawing.Point(94, 46)
        Me.txtDRAREBEX_ShopID.Name = "txtDRAREBEX_ShopID"
        Me.txtDRAREBEX_ShopID.Size = New System.Drawing.Size(123, 20)
        Me.txtDRAREBEX_ShopID.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(43, 49)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(46, 13)
        Me.Label7.TabIndex = 4
        Me.Label7.Text = "Shop ID"
        '
        'txtDRAREBEX_ShopName
        '
        Me.txtDRAREBEX_ShopName.Location = New System.Drawing.Point(94, 14)
        Me.txtDRAREBEX_ShopName.Name = "txtDRAREBEX_ShopName"
        Me.txtDRAREBEX_ShopName.Size = New System.Drawing.Size(162, 20)
        Me.txtDRAREBEX_ShopName.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(26, 17)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(63, 13)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "Shop Name"
        '
        '_File
        '
        Me._File.Controls.Add(Me.tabFile_ServerFrequency)
        Me._File.Location = New System.Drawing.Point(4, 22)
        Me._File.Name = "_File"
        Me._File.Padding = New System.Windows.Forms.Padding(3)
        Me._File.Size = New System.Drawing.Size(572, 175)
        Me._File.TabIndex = 1
        Me._File.Text = "File"
        Me._File.UseVisualStyleBackColor = True
        '
        'tabFile_ServerFrequency
        '
        Me.tabFile_ServerFrequency.Controls.Add(Me._Server)
        Me.tabFile_ServerFrequency.Controls.Add(Me._Frequency)
        Me.tabFile_ServerFrequency.Location = New System.Drawing.Point(17, 14)
        Me.tabFile_ServerFrequency.Name = "tabFile_ServerFrequency"
        Me.tabFile_ServerFrequency.SelectedIndex = 0
        Me.tabFile_ServerFrequency.Size = New System.Drawing.Size(549, 142)
        Me.tabFile_ServerFrequency.TabIndex = 0
        '
        '_Server
        '
        Me._Server.Controls.Add(Me.txtFile_Server_Password)
        Me._Server.Controls.Add(Me.Label13)
        Me._Server.Controls.Add(Me.txtFile_Server_UserName)
        Me._Server.Controls.Add(Me.Label14)
        Me._Server.Controls.Add(Me.cmdTestServerConnection)
        Me._Server.Controls.Add(Me.cmdOutputFileLocation)
        Me._Server.Controls.Add(Me.txtFile_Server_OutputFileLocation)
        Me._Server.Controls.Add(Me.Label3)
        Me._Server.Controls.Add(Me.txtFile_Server_DatabaseName)
        Me._Server.Controls.Add(Me.Label2)
        Me._Server.Controls.Add(Me.txtFile_Server_ServerName)
        Me._Server.Controls.Add(Me.Label1)
        Me._Server.Location = New System.Drawing.Point(4, 22)
        Me._Server.Name = "_Server"
        Me._Server.Padding = New System.Windows.Forms.Padding(3)
        Me._Server.Size = New System.Drawing.Size(541, 116)
        Me._Server.TabIndex = 0
        Me._Server.Text = "Server"
        Me._Server.UseVisualStyleBackColor = True
        '
        'txtFile_Server_Password
        '
        Me.txtFile_Server_Password.Location = New System.Drawing.Point(362, 49)
        Me.txtFile_Server_Password.Name = "txtFile_Server_Password"
        Me.txtFile_Server_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFile_Server_Password.Size = New System.Drawing.Size(161, 20)
        Me.txtFile_Server_Password.TabIndex = 3
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(300, 53)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(53, 13)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "Password"
        '
        'txtFile_Server_UserName
        '
        Me.txtFile_Server_UserName.Location = New System.Drawing.Point(359, 11)
        Me.txtFile_Server_UserName.Name = "txtFile_Server_UserName"
        Me.txtFile_Server_UserName.Size = New System.Drawing.Size(164, 20)
        Me.txtFile_Server_UserName.TabIndex = 2
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(293, 14)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(60, 13)
        Me.Label14.TabIndex = 8
        Me.Label14.Text = "User Name"
        '
        'cmdTestServerConnection
        '
        Me.cmdTestServerConnection.Enabled = False
        Me.cmdTestServerConnection.Location = New System.Drawing.Point(449, 83)
        Me.cmdTestServerConnection.Name = "cmdTestServerConnection"
        Me.cmdTestServerConnection.Size = New System.Drawing.Size(74, 21)
        Me.cmdTestServerConnection.TabIndex = 5
        Me.cmdTestServerConnection.Text = "Test"
        Me.cmdTestServerConnection.UseVisualStyleBackColor = True
        '
        'cmdOutputFileLocation
        '
        Me.cmdOutputFileLocation.Location = New System.Drawing.Point(293, 83)
        Me.cmdOutputFileLocation.Name = "cmdOutputFileLocation"
        Me.cmdOutputFileLocation.Size = New System.Drawing.Size(36, 20)
        Me.cmdOutputFileLocation.TabIndex = 6
        Me.cmdOutputFileLocation.Text = ". . ."
        Me.cmdOutputFileLocation.TextAlign = System.Drawing.ContentAlignment.TopCenter
        Me.cmdOutputFileLocation.UseVisualStyleBackColor = True
        '
        'txtFile_Server_OutputFileLocation
        '
        Me.txtFile_Server_OutputFileLocation.Location = New System.Drawing.Point(119, 83)
        Me.txtFile_Server_OutputFileLocation.Name = "txtFile_Server_OutputFileLocation"
        Me.txtFile_Server_OutputFileLocation.Size = New System.Drawing.Size(175, 20)
        Me.txtFile_Server_OutputFileLocation.TabIndex = 4
        Me.txtFile_Server_OutputFileLocation.Text = "C:\DRAREBEXExport"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(102, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Output File Location"
        '
        'txtFile_Server_DatabaseName
        '
        Me.txtFile_Server_DatabaseName.Location = New System.Drawing.Point(119, 49)
        Me.txtFile_Server_DatabaseName.Name = "txtFile_Server_DatabaseName"
        Me.txtFile_Server_DatabaseName.Size = New System.Drawing.Size(161, 20)
        Me.txtFile_Server_DatabaseName.TabIndex = 1
        Me.txtFile_Server_DatabaseName.Text = "iAutoFocus"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(28, 53)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Database Name"
        '
        'txtFile_Server_ServerName
        '
        Me.txtFile_Server_ServerName.Location = New System.Drawing.Point(119, 11)
        Me.txtFile_Server_ServerName.Name = "txtFile_Server_ServerName"
        Me.txtFile_Server_ServerName.Size = New System.Drawing.Size(164, 20)
        Me.txtFile_Server_ServerName.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(43, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(69, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Server Name"
        '
        '_Frequency
        '
        Me._Frequency.Controls.Add(Me.cmdSendDRAREBEXFileNow)
        Me._Frequency.Controls.Add(Me.Label5)
        Me._Frequency.Controls.Add(Me.txtFile_Frequency_SendFileEveryXMinutes)
        Me._Frequency.Controls.Add(Me.Label4)
        Me._Frequency.Location = New System.Drawing.Point(4, 22)
        Me._Frequency.Name = "_Frequency"
        Me._Frequency.Padding = New System.Windows.Forms.Padding(3)
        Me._Frequency.Size = New System.Drawing.Size(541, 116)
        Me._Frequency.TabIndex = 1
        Me._Frequency.Text = "Frequency"
        Me._Frequency.UseVisualStyleBackColor = True
        '
        'cmdSendDRAREBEXFileNow
        '
        Me.cmdSendDRAREBEXFileNow.Location = New System.Drawing.Point(157, 8)
        Me.cmdSendDRAREBEXFileNow.Name = "cmdSendDRAREBEXFileNow"
        Me.cmdSendDRAREBEXFileNow.Size = New System.Drawing.Size(81, 23)
        Me.cmdSendDRAREBEXFileNow.TabIndex = 3
        Me.cmdSendDRAREBEXFileNow.Text = "Send Now"
        Me.cmdSendDRAREBEXFileNow.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(108, 13)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "minutes"
        '
        'txtFile_Frequency_SendFileEveryXMinutes
        '
        Me.txtFile_Frequency_SendFileEveryXMinutes.Location = New System.Drawing.Point(59, 10)
        Me.txtFile_Frequency_SendFileEveryXMinutes.Name = "txtFile_Frequency_SendFileEveryXMinutes"
        Me.txtFile_Frequency_SendFileEveryXMinutes.Size = New System.Drawing.Size(43, 20)
        Me.txtFile_Frequency_SendFileEveryXMinutes.TabIndex = 1
        Me.txtFile_Frequency_SendFileEveryXMinutes.Text = "60"
        Me.txtFile_Frequency_SendFileEveryXMinutes.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(22, 13)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Every"
        '
        'cmdSaveSettings
        '
        Me.cmdSaveSettings.Enabled = False
        Me.cmdSaveSettings.Location = New System.Drawing.Point(507, 224)
        Me.cmdSaveSettings.Name = "cmdSaveSettings"
        Me.cmdSaveSettings.Size = New System.Drawing.Size(81, 23)
        Me.cmdSaveSettings.TabIndex = 0
        Me.cmdSaveSettings.Text = "Save"
        Me.cmdSaveSettings.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cmdStopService)
        Me.GroupBox2.Controls.Add(Me.cmdStartService)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 275)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(206, 47)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = " Service "
        '
        'cmdStopService
        '
        Me.cmdStopService.Enabled = False
        Me.cmdStopService.Location = New System.Drawing.Point(113, 16)
        Me.cmdStopService.Name = "cmdStopService"
        Me.cmdStopService.Size = New System.Drawing.Size(78, 23)
        Me.cmdStopService.TabIndex = 1
        Me.cmdStopService.Text = "Stop"
        Me.cmdStopService.UseVisualStyleBackColor = True
        '
        'cmdStartService
        '
        Me.cmdStartService.Enabled = False
        Me.cmdStartService.Location = New System.Drawing.Point(16, 16)
        Me.cmdStartService.Name = "cmdStartService"
        Me.cmdStartService.Size = New System.Drawing.Size(83, 24)
        Me.cmdStartService.TabIndex = 0
        Me.cmdStartService.Text = "Start"
        Me.cmdStartService.UseVisualStyleBackColor = True
        '
        'fbdOutputFileLocation
        '
        Me.fbdOutputFileLocation.Description = "Select the folder for the DRAREBEX SELLEVEL Output file"
        Me.fbdOutputFileLocation.RootFolder = System.Environment.SpecialFolder.MyComputer
        '
        'scELRITOR_Service
        '
        Me.scELRITOR_Service.ServiceName = "ELRITOR_FileCreate"
        '
        'niDRAREBEXInterface
        '
        Me.niDRAREBEXInterface.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.niDRAREBEXInterface.BalloonTipText = "Click to request DRAREBEX File"
        Me.niDRAREBEXInterface.BalloonTipTitle = "AutoFocus - DRAREBEX SELLEVEL Interface"
        Me.niDRAREBEXInterface.ContextMenuStrip = Me.cmsDRAREBEXInterface
        Me.niDRAREBEXInterface.Icon = CType(resources.GetObject("niDRAREBEXInterface.Icon"), System.Drawing.Icon)
        Me.niDRAREBEXInterface.Text = "AutoFocus - DRAREBEX SELLEVEL Interface"
        Me.niDRAREBEXInterface.Visible = True
        '
        'cmsDRAREBEXInterface
        '
        Me.cmsDRAREBEXInterface.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Request, Me.Restore, Me.ExitInterface})
        Me.cmsDRAREBEXInterface.Name = "cmsDRAREBEXInterface"
        Me.cmsDRAREBEXInterface.ShowImageMargin = False
        Me.cmsDRAREBEXInterface.ShowItemToolTips = False
        Me.cmsDRAREBEXInterface.Size = New System.Drawing.Size(142, 70)
        '
        'Request
        '
        Me.Request.Name = "Request"
        Me.Request.Size = New System.Drawing.Size(141, 22)
        Me.Request.Text = "Re&quest DRAREBEX File"
        '
        'Restore
        '
        Me.Restore.Name = "Restore"
        Me.Restore.Size = New System.Drawing.Size(141, 22)
        Me.Restore.Text = "&Restore"
        '
        'ExitInterface
        '
        Me.ExitInterface.Name = "ExitInterface"
        Me.ExitInterface.Size = New System.Drawing.Size(141, 22)
        Me.ExitInterface.Text = "E&xit"
        '
        'DRAREBEXInterface
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(627, 332)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DRAREBEXInterface"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "EltaLio Software AutoFocus - DRAREBEX SELLEVEL Interface"
        Me.GroupBox1.ResumeLayout(False)
        Me.tabDRAREBEXFile.ResumeLayout(False)
        Me._DRAREBEX.ResumeLayout(False)
        Me._DRAREBEX.PerformLayout()
        Me._File.ResumeLayout(False)
        Me.tabFile_ServerFrequency.ResumeLayout(False)
        Me._Server.ResumeLayout(False)
        Me._Server.PerformLayout()
        Me._Frequency.ResumeLayout(False)
        Me._Frequency.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.cmsDRAREBEXInterface.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tabDRAREBEXFile As System.Windows.Forms.TabControl
    Friend WithEvents _DRAREBEX As System.Windows.Forms.TabPage
    Friend WithEvents _File As System.Windows.Forms.TabPage
    Friend WithEvents tabFile_ServerFrequency As System.Windows.Forms.TabControl
    Friend WithEvents _Server As System.Windows.Forms.TabPage
    Friend WithEvents _Frequency As System.Windows.Forms.TabPage
    Friend WithEvents cmdSaveSettings As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtFile_Server_DatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtFile_Server_ServerName As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cmdStopService As System.Windows.Forms.Button
    Friend WithEvents cmdStartService As System.Windows.Forms.Button
    Friend WithEvents cmdOutputFileLocation As System.Windows.Forms.Button
    Friend WithEvents txtFile_Server_OutputFileLocation As System.Windows.Forms.TextBox
    Friend WithEvents fbdOutputFileLocation As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtFile_Frequency_SendFileEveryXMinutes As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_DaysPriortoArrival As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_Message As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_PartnerName As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_Version As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_Name As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_ShopID As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtDRAREBEX_ShopName As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdSendDRAREBEXFileNow As System.Windows.Forms.Button
    Friend WithEvents cmdTestServerConnection As System.Windows.Forms.Button
    Friend WithEvents scELRITOR_Service As System.ServiceProcess.ServiceController
    Friend WithEvents niDRAREBEXInterface As System.Windows.Forms.NotifyIcon
    Friend WithEvents cmsDRAREBEXInterface As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents Request As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Restore As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitInterface As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents txtFile_Server_Password As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtFile_Server_UserName As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label

End Class
