' Tray-resident Windows Forms window that loads export settings from the application config
' through Helpers, lets the user edit them, saves them back and controls a Windows service through
' the scELRITOR_Service ServiceController. Load fills each box and the shared
' Helpers._holdConfigSettings from the config, then turns off the Save button, because filling the
' boxes fires the TextChanged handler that enables it. Saving writes every box, copies this
' program's config file beside the executable under the service's config name and, if the service
' is running, stops and restarts it so it reads the new values. The tray icon's menu and
' double-click build an export file on demand, and closing the window only hides it unless
' boolConfirmExit was set first.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Configuration
Imports System.ServiceProcess
Imports System.Security.Principal
Imports System.Security.Permissions
Imports System.Runtime.InteropServices

''' <summary>
''' This is the tray form that edits the export settings, writes them to the config file and starts
''' or stops the ELRITOR_FileCreate service through scELRITOR_Service.
''' </summary>
Public Class DRAREBEXInterface

#Region " Public Variables and Objects "

    ''' <summary>
    ''' Set to True by every exit path in this form just before Application.Exit, so FormClosing
    ''' lets the close go through instead of cancelling it and hiding the window to the tray.
    ''' </summary>
    Public boolConfirmExit As Boolean

#End Region

#Region " Private Routine Used by More than One Event "

    ''' <summary>
    ''' Each Enter handler in this group selects the box's whole text, so typing replaces the old
    ''' value rather than adding to it.
    ''' </summary>
    Private Sub txtFile_Server_ServerName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_ServerName.Enter
        txtFile_Server_ServerName.SelectAll()
    End Sub

    Private Sub txtFile_Server_DatabaseName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_DatabaseName.Enter
        txtFile_Server_DatabaseName.SelectAll()
    End Sub

    Private Sub txtFile_Server_OutputFileLocation_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_OutputFileLocation.Enter
        txtFile_Server_OutputFileLocation.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_ShopName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_ShopName.Enter
        txtDRAREBEX_ShopName.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_Name_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_Name.Enter
        txtDRAREBEX_Name.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_ShopID_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_ShopID.Enter
        txtDRAREBEX_ShopID.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_Version_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_Version.Enter
        txtDRAREBEX_Version.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_PartnerName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_PartnerName.Enter
        txtDRAREBEX_PartnerName.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_Message_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_Message.Enter
        txtDRAREBEX_Message.SelectAll()
    End Sub

    Private Sub txtDRAREBEX_DaysPriortoArrival_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_DaysPriortoArrival.Enter
        txtDRAREBEX_DaysPriortoArrival.SelectAll()
    End Sub

    Private Sub txtFile_Frequency_SendFileEveryXMinutes_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Frequency_SendFileEveryXMinutes.Enter
        txtFile_Frequency_SendFileEveryXMinutes.SelectAll()
    End Sub

    ''' <summary>
    ''' Moves focus to the first box of the chosen inner tab: index 0 is the server tab and index 1
    ''' the frequency tab; any other index leaves focus where it is.
    ''' </summary>
    Private Sub tabFile_ServerFrequency_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabFile_ServerFrequency.SelectedIndexChanged
        Select Case (tabFile_ServerFrequency.SelectedIndex())
            Case (0)
                txtFile_Server_ServerName.Focus()
            Case (1)
                txtFile_Frequency_SendFileEveryXMinutes.Focus()
        End Select
    End Sub

    ''' <summary>
    ''' The outer tab at index 0 focuses the shop name box; at index 1 it repeats the inner tab's
    ''' own focus choice for whichever inner tab is showing, so the right box gets focus without
    ''' switching inner tabs.
    ''' </summary>
    Private Sub tabDRAREBEXFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabDRAREBEXFile.SelectedIndexChanged
        Select Case (tabDRAREBEXFile.SelectedIndex())
            Case (0)
                txtDRAREBEX_ShopName.Focus()
            Case (1)
                Select Case (tabFile_ServerFrequency.SelectedIndex())
                    Case (0)
                        txtFile_Server_ServerName.Focus()
                    Case (1)
                        txtFile_Frequency_SendFileEveryXMinutes.Focus()
                End Select
        End Select
    End Sub

#End Region

#Region " Form Events "

    Private Sub DRAREBEXInterface_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strSetting As String
        Dim boolConfigFileExists As Boolean

        ' The window starts hidden and not top level, so at launch only the tray icon is seen; the
        ' Restore menu item turns both back on.
        Me.Visible = False

        Me.TopLevel = False

        ' Counts running processes sharing this program's process name; the current one is always
        ' among them, so more than one means another copy is already open, and this copy quits
        ' after the message.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            'Already running, exit application
            MessageBox.Show("EltaLio Software AutoFocus - DRAREBEX SELLEVEL Interface is already running.", "Application Already Running", MessageBoxButtons.OK, MessageBoxIcon.Information)
            boolConfirmExit = True
            Application.Exit()
            Exit Sub
        End If

        Me.Text = "EltaLio Software AutoFocus - DRAREBEX SELLEVEL Interface, Version: " + Application.ProductVersion.ToString

        ' Checked once here; the service status check at the end of Load runs only when this
        ' config file exists.
        boolConfigFileExists = My.Computer.FileSystem.FileExists(System.IO.Path.Combine(Application.StartupPath, "DRAREBEX-SELLEVEL.exe.config"))

        'Read the settings from the config file.
        strSetting = Helpers.ReadSetting("DRAREBEX_ShopName")
        ' ReadSetting returning Nothing means the key is absent, and the box and the held setting
        ' then keep their defaults. Each block below repeats this pattern for one key, copying the
        ' value both into its box and into the matching field of Helpers._holdConfigSettings.
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_ShopName.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXShopName = strSetting
        End If

        strSetting = Helpers.ReadSetting("DRAREBEX_Name")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_Name.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXName = strSetting
        End If

        strSetting = Helpers.ReadSetting("DRAREBEX_ShopID")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_ShopID.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXShopID = strSetting
        End If

        strSetting = Helpers.ReadSetting("DRAREBEX_Version")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_Version.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXVersion = strSetting
        End If

        strSetting = Helpers.ReadSetting("DRAREBEX_PartnerName")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_PartnerName.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXPartnerName = strSetting
        End If

        strSetting = Helpers.ReadSetting("DRAREBEX_Message")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_Message.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXMessage = strSetting
        End If

        strSetting = Helpers.ReadSetting("DRAREBEX_DaysPriorToArrival")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtDRAREBEX_DaysPriortoArrival.Text = strSetting
            Helpers._holdConfigSettings._DRAREBEXDaysPriorToArrival = strSetting
        End If

        strSetting = Helpers.ReadSetting("File_Server_ServerName")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtFile_Server_ServerName.Text = strSetting
            Helpers._holdConfigSettings._FileServerServerName = strSetting
        End If

        strSetting = Helpers.ReadSetting("File_Server_DatabaseName")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtFile_Server_DatabaseName.Text = strSetting
            Helpers._holdConfigSettings._FileServerDatabaseName = strSetting
        End If

        strSetting = Helpers.ReadSetting("Credentials")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtFile_Server_UserName.Text = strSetting.Substring(strSetting.IndexOf("= ") + 2, strSetting.ToString.LastIndexOf(";") - (strSetting.IndexOf("= ") + 2)).Trim
            txtFile_Server_Password.Text = strSetting.Substring(strSetting.LastIndexOf("= ") + 2).Trim
        End If

        strSetting = Helpers.ReadSetting("File_Server_OutputFileLocation")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtFile_Server_OutputFileLocation.Text = strSetting
            Helpers._holdConfigSettings._FileServerOutputFileLocation = strSetting
        End If

        strSetting = Helpers.ReadSetting("File_Frequency_SendFileEveryXMinutes")
        If strSetting IsNot Nothing Then
            'Value exists in the config file
            txtFile_Frequency_SendFileEveryXMinutes.Text = strSetting
            Helpers._holdConfigSettings._FileFrequencySendFileEveryXMinutes = strSetting
        End If
        ' Filling the boxes above fired SetSave for each box whose text changed, which enabled
        ' Save and, for a server box, disabled Test Connection. Save is turned back off here
        ' because nothing has been edited yet; Test Connection stays as SetSave left it until a
        ' server box loses focus or settings are saved.
        cmdSaveSettings.Enabled = False

        If boolConfigFileExists Then
            Try
                ' ServiceController.Status throws when no service of that name is installed, and
                ' that case lands in the Catch, which reports it and quits. Otherwise Start is
                ' offered only when the service is not running and Stop only when it is.
                If scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Running Then
                    cmdStartService.Enabled = False
                    cmdStopService.Enabled = True
                Else
                    cmdStartService.Enabled = True
                    cmdStopService.Enabled = False
                End If
            Catch ex As Exception
                MessageBox.Show("The 'DRAREBEX SELLEVEL File Create' service does not seem to be installed. You may need to uninstall and reinstall the EltaLio Software DRAREBEX SELLEVEL Interface application." & vbCrLf & vbCrLf & "Please contact EltaLio Software Support at (555) 010-0100 for further assistance.", "Service Not Installed", MessageBoxButtons.OK, MessageBoxIcon.Error)
                boolConfirmExit = True
                Application.Exit()
                Exit Sub
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shown runs after Load, once the form is first displayed, putting focus in the first box of
    ''' the first tab.
    ''' </summary>
    Private Sub DRAREBEXInterface_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        txtDRAREBEX_ShopName.Focus()
    End Sub

#End Region

#Region " Page: DRAREBEX - Rodeo "

#Region " Textbox TextChanged Events "

    Private Sub txtDRAREBEX_ShopName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtDRAREBEX_Name_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtDRAREBEX_Version_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtDRAREBEX_ShopID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtDRAREBEX_PartnerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtDRAREBEX_Message_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtDRAREBEX_DaysPriortoArrival_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

#End Region

#End Region

#Region " Page: File - Server "

    ''' <summary>
    ''' Test Connection is enabled only while Save is disabled, that is while the boxes hold what
    ''' was last saved, and only when both the server and database names are filled. With unsaved
    ''' edits this handler leaves the button as SetSave set it.
    ''' </summary>
    Private Sub txtFile_Server_ServerName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_ServerName.LostFocus
        If cmdSaveSettings.Enabled = False Then
            If String.IsNullOrEmpty(txtFile_Server_ServerName.Text) = False And String.IsNullOrEmpty(txtFile_Server_DatabaseName.Text) = False Then
                cmdTestServerConnection.Enabled = True
            Else
                cmdTestServerConnection.Enabled = False
            End If
        End If
    End Sub

    Private Sub txtFile_Server_ServerName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    ''' <summary>
    ''' Same rule as the server-name handler, so leaving either of the two boxes reevaluates it.
    ''' </summary>
    Private Sub txtFile_Server_DatabaseName_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_DatabaseName.LostFocus
        If cmdSaveSettings.Enabled = False Then
            If String.IsNullOrEmpty(txtFile_Server_ServerName.Text) = False And String.IsNullOrEmpty(txtFile_Server_DatabaseName.Text) = False Then
                cmdTestServerConnection.Enabled = True
            Else
                cmdTestServerConnection.Enabled = False
            End If
        End If
    End Sub

    Private Sub txtFile_Server_DatabaseName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

    Private Sub txtFile_Server_OutputFileLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

#End Region

#Region " Page: File - Frequency "

    Private Sub txtFile_Frequency_SendFileEveryXMinutes_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        cmdSaveSettings.Enabled = True
    End Sub

#End Region

#Region " Command Button Events "

    ''' <summary>
    ''' Single TextChanged handler for every editable box: any edit enables Save, and an edit to the
    ''' server, database, user or password box also disables Test Connection until the change is
    ''' saved. The Select matches on the control's Name, so renaming one of those four boxes drops
    ''' it from that case; the cast expects every handled control to be a TextBox.
    ''' </summary>
    Private Sub SetSave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDRAREBEX_ShopName.TextChanged, txtDRAREBEX_Name.TextChanged, txtDRAREBEX_ShopID.TextChanged, txtDRAREBEX_Version.TextChanged, txtDRAREBEX_PartnerName.TextChanged, txtDRAREBEX_Message.TextChanged, txtDRAREBEX_DaysPriortoArrival.TextChanged, txtFile_Server_ServerName.TextChanged, txtFile_Server_DatabaseName.TextChanged, txtFile_Server_OutputFileLocation.TextChanged, txtFile_Frequency_SendFileEveryXMinutes.TextChanged, txtFile_Server_UserName.TextChanged, txtFile_Server_Password.TextChanged
        cmdSaveSettings.Enabled = True
        Select Case CType(sender, TextBox).Name
            Case "txtFile_Server_ServerName", "txtFile_Server_DatabaseName", "txtFile_Server_UserName", "txtFile_Server_Password"
                cmdTestServerConnection.Enabled = False
        End Select
    End Sub

    Private Sub cmdSaveSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveSettings.Click
        ' The wait cursor covers the writes and the config copy; it is reset before the service
        ' restart below.
        Cursor.Current = Cursors.WaitCursor

        'Write the config values to the config file.
        'DRAREBEX SELLEVEL Page
        If txtDRAREBEX_ShopName.Text IsNot Nothing Then
            ' Each block writes one box to the key Load reads for it, so the key names here must
            ' match those in Load exactly.
            Helpers.WriteSetting("DRAREBEX_ShopName", txtDRAREBEX_ShopName.Text.ToString)
        End If

        If txtDRAREBEX_Name.Text IsNot Nothing Then
            Helpers.WriteSetting("DRAREBEX_Name", txtDRAREBEX_Name.Text.ToString)
        End If

        If txtDRAREBEX_ShopID.Text IsNot Nothing Then
            Helpers.WriteSetting("DRAREBEX_ShopID", txtDRAREBEX_ShopID.Text.ToString)
        End If

        If txtDRAREBEX_Version.Text IsNot Nothing Then
            Helpers.WriteSetting("DRAREBEX_Version", txtDRAREBEX_Version.Text.ToString)
        End If

        If txtDRAREBEX_PartnerName.Text IsNot Nothing Then
            Helpers.WriteSetting("DRAREBEX_PartnerName", txtDRAREBEX_PartnerName.Text.ToString)
        End If

        If txtDRAREBEX_Message.Text IsNot Nothing Then
            Helpers.WriteSetting("DRAREBEX_Message", txtDRAREBEX_Message.Text.ToString)
        End If

        If txtDRAREBEX_DaysPriortoArrival.Text IsNot Nothing Then
            Helpers.WriteSetting("DRAREBEX_DaysPriorToArrival", txtDRAREBEX_DaysPriortoArrival.Text.ToString)
        End If

        'File Page - Server Tab
        If txtFile_Server_ServerName.Text IsNot Nothing Then
            Helpers.WriteSetting("File_Server_ServerName", txtFile_Server_ServerName.Text.ToString)
        End If

        If txtFile_Server_DatabaseName.Text IsNot Nothing Then
            Helpers.WriteSetting("File_Server_DatabaseName", txtFile_Server_DatabaseName.Text.ToString)
        End If

        If txtFile_Server_UserName.Text IsNot Nothing And txtFile_Server_Password.Text IsNot Nothing Then
            ' Builds the single Credentials string that Load splits apart again; any change to
            ' this layout, such as the spaces around "=" or the order of UID and Password, must be
            ' matched in the parsing in Load.
            Helpers.WriteSetting("Credentials", "; UID = " & txtFile_Server_UserName.Text & "; Password = " & txtFile_Server_Password.Text)
        End If

        If txtFile_Server_OutputFileLocation.Text IsNot Nothing Then
            Helpers.WriteSetting("File_Server_OutputFileLocation", txtFile_Server_OutputFileLocation.Text.ToString)
        End If

        'File Page - Frequency Tab
        If txtFile_Frequency_SendFileEveryXMinutes.Text IsNot Nothing Then
            Helpers.WriteSetting("File_Frequency_SendFileEveryXMinutes", txtFile_Frequency_SendFileEveryXMinutes.Text.ToString)
        End If

        'Updating the service settings in the folder
        If My.Computer.FileSystem.FileExists(Reflection.Assembly.GetExecutingAssembly.Location + ".config") Then
            ' The saved config is copied beside this executable as ELRITOR_FileCreate.exe.config,
            ' overwriting any earlier copy. Nothing is copied when this program's own config file
            ' is absent.
            My.Computer.FileSystem.CopyFile(System.Reflection.Assembly.GetExecutingAssembly.Location + ".config", Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "ELRITOR_FileCreate.exe.config"), True)
            ' Status is a cached snapshot until Refresh is called, so it is refreshed before
            ' deciding whether to offer Start for a stopped service.
            scELRITOR_Service.Refresh()
            If scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                cmdStartService.Enabled = True
            End If
        End If

        Cursor.Current = Cursors.Default

        'Restart the Service after changes are saved
        scELRITOR_Service.Refresh()
        ' A running service is stopped and started again so it reads the copied config; a stopped
        ' service is left stopped.
        If scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Running Then

            'Stop the Service if running
            scELRITOR_Service.Stop()
            scELRITOR_Service.Refresh()
            ' Polls until the service leaves StopPending; each Refresh is needed because Status
            ' would otherwise never change inside the loop. The UI thread is held while it waits.
            While scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.StopPending
                scELRITOR_Service.Refresh()
            End While
            ' The buttons are switched only when the stop actually reached Stopped.
            If scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Stopped Then
                cmdStopService.Enabled = False
                cmdStartService.Enabled = True
            End If

            'Start the Service
            scELRITOR_Service.Start()
            scELRITOR_Service.Refresh()
            ' Same polling as for the stop, waiting for the service to leave StartPending.
            While scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.StartPending
                scELRITOR_Service.Refresh()
            End While
            ' Any final state other than Running, such as Stopped after a failed start, gets the
            ' message asking for a manual start, and the buttons stay as they were set after the
            ' stop.
            If scELRITOR_Service.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                MessageBox.Show("The EltaLio Software AutoFocus - DRAREBEX SELLEVEL Interface service for these changes did not restart automaticaly." & vbCrLf & "Please restart the service manually by using the ""Start"" button.", "Restart Service", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                cmdStartService.Enabled = False
                cmdStopService.Enabled = True
            End If
        End If

        ' After a save the boxes match the config again, so Save is turned off and Test Connection
        ' on, whatever the boxes hold.
        cmdSaveSettings.Enabled = False
        cmdTestServerConnection.Enabled = True

        ConfigurationManager.RefreshSection("File_Server_OutputFileLocation")
    End Sub

    Private Sub cmdOutputFileLocation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOutputFileLocation.Click
        ' The browse dialog opens at the current path, or at C:\ when the box is empty.
        If String.IsNullOrEmpty(txtFile_Server_OutputFileLocation.Text.ToString) = False Then
            fbdOutputFileLocation.SelectedPath = txtFile_Server_OutputFileLocation.Text.ToString
        Else
            fbdOutputFileLocation.SelectedPath = "C:\"
        End If
        fbdOutputFileLocation.ShowDialog()
        ' The dialog result is not checked: on Cancel, SelectedPath is still the path set above,
        ' so the box keeps its value, except that an empty box becomes C:\, which fires SetSave.
        txtFile_Server_OutputFileLocation.Text = fbdOutputFileLocation.SelectedPath.ToString
    End Sub

    Private Sub cmdTestServerConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTestServerConnection.Click
        Dim sqlConn As New Connection
        Dim dr As SqlDataReader = Nothing
        Dim cmd As New SqlCommand

        ' When the connection is not open after construction, the handler does nothing and shows
        ' no message.
        If sqlConn._connection.State = ConnectionState.Open Then
            Try
                cmd.CommandText = "SELECT CompanyName FROM CompanyInfo"
                cmd.Connection = sqlConn._connection
                dr = cmd.ExecuteReader()

                ' The reader is used only to tell whether CompanyInfo returned any row; no value
                ' from it is read.
                If dr.HasRows = False Then
                    MessageBox.Show("There is an error getting data from the database." & vbCrLf & "Please check the server and database name and try the test connection again.", "Database Connection Failed", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    MessageBox.Show("The connection to the server and database were successful.", "Database Test Successful", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As SqlException
                MessageBox.Show("There was an SQL error in attempting to connect to the SQL database server." & vbCrLf & ex.Message, "SQL Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Catch ex As Exception
                MessageBox.Show("There was a general exception from attempting to connect to the database." & vbCrLf & ex.Message, "General Exception", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Finally closes the connection whether the query succeeded, returned no rows or
                ' threw.
                sqlConn.Close()
            End Try
        End If
    End Sub

    Private Sub txtFile_Server_OutputFileLocation_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_OutputFileLocation.Leave
        ' Runs when focus leaves the location box; an empty box is not an existing directory, so
        ' it prompts as well.
        Dim boolFileExists As Boolean = Directory.Exists(txtFile_Server_OutputFileLocation.Text)

        If boolFileExists = False Then
            ' Only Yes acts; No and Cancel both leave the box and the disk unchanged, and focus
            ' moves on either way.
            Select Case MessageBox.Show("Directory, " & txtFile_Server_OutputFileLocation.Text & " does not exist. Do you want to create it?", "Directory Does Not Exist", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
                Case (DialogResult.Yes)
                    Try
                        Directory.CreateDirectory(txtFile_Server_OutputFileLocation.Text)
                    Catch ex As Exception
                        MessageBox.Show("There was an error while attempting to create the output file directory location." & vbCrLf & ex.Message, "Directory Create Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Builds the export file on the UI thread; errors come back as the message shown by
    ''' _createDRAREBEXFile.
    ''' </summary>
    Private Sub cmdSendDRAREBEXFileNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendDRAREBEXFileNow.Click
        _createDRAREBEXFile()
    End Sub

    Private Sub cmdStartService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStartService.Click
        ' Refresh the status of the service.
        scELRITOR_Service.Refresh()

        ' Start the service if the current status is stopped.
        If scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Stopped Then

            ' Start is attempted only from Stopped; in any other state, such as a pending one, the
            ' click does nothing.
            Cursor.Current = Cursors.WaitCursor

            ' Start the service, and display it's current status.
            Try
                scELRITOR_Service.Start()

                Cursor.Current = Cursors.WaitCursor

                ' Start returns before the service is up, so the final state is read only after
                ' this loop sees StartPending end.
                While scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.StartPending
                    scELRITOR_Service.Refresh()
                End While

                Cursor.Current = Cursors.Default

                ' A service that fails while starting falls back to Stopped and can be started
                ' again.
                cmdStopService.Enabled = (scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Running)
                cmdStartService.Enabled = Not cmdStopService.Enabled
            Catch ex As Exception
                ' An exception from Start leaves both buttons as they were.
                MessageBox.Show("There was an exception while attempting to start the DRAREBEX SELLEVEL Service." & vbCrLf & ex.Message, "Error While Starting Service", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Cursor.Current = Cursors.Default
            End Try

            Cursor.Current = Cursors.Default
        End If
    End Sub

    Private Sub cmdStopService_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopService.Click
        ' Refresh the status of the service.
        scELRITOR_Service.Refresh()

        ' Stop the service if the current status is running.
        If scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.Running Then

            Cursor.Current = Cursors.WaitCursor

            ' Stop the service, and display it's current status.
            Try
                ' Stop is attempted only when the service is Running; after the StopPending wait
                ' the buttons offer Start again without checking the final state.
                scELRITOR_Service.Stop()

                Cursor.Current = Cursors.WaitCursor

                While scELRITOR_Service.Status = ServiceProcess.ServiceControllerStatus.StopPending
                    scELRITOR_Service.Refresh()
                End While

                Cursor.Current = Cursors.Default

                cmdStartService.Enabled = True
                cmdStopService.Enabled = False
            Catch ex As Exception
                MessageBox.Show("There was an exception while attempting to stop the DRAREBEX SELLEVEL Service." & vbCrLf & ex.Message, "Error While Starting Service", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Cursor.Current = Cursors.Default
            End Try

            Cursor.Current = Cursors.Default
        End If
    End Sub

#End Region

#Region " Routines "

    ''' <summary>
    ''' Builds one export file with a new fileExport: _connectQuery runs first, and _createXMLFile
    ''' runs only when that query left a work-order count above zero, so a query that finds nothing
    ''' writes no file. Any exception from either step becomes one message box and is not rethrown.
    ''' </summary>
    Private Sub _createDRAREBEXFile()
        Try
            Dim froc As New fileExport

            froc._connectQuery()
            If froc.NumberOfWorkOrders_SentInFile > 0 Then
                froc._createXMLFile()
            End If
        Catch ex As Exception
            ' fileExport passes its database errors on; the last file is left as it was.
            MessageBox.Show("The DRAREBEX file was not created." & vbCrLf & ex.Message, "DRAREBEX File Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region " Notify Icon Events "

    Private Sub cmsDRAREBEXInterface_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles cmsDRAREBEXInterface.ItemClicked
        Dim x As String
        ' ToolStripItem.ToString returns the item's Text with its ampersand mnemonic, so these
        ' comparisons must match the menu text exactly; any other item only closes the menu.
        x = e.ClickedItem.ToString

        If x = "Re&quest DRAREBEX File" Then
            Dim frmN As New NotifyCreate
            frmN.Show()
            ' DoEvents lets the notice window paint before the UI thread is held by the
            ' five-second Sleep and the export that follows.
            Application.DoEvents()
            System.Threading.Thread.Sleep(5000)
            _createDRAREBEXFile()
            frmN.Hide()
            frmN.Close()
            frmN = Nothing
        ElseIf x = "&Restore" Then
            ' Restore undoes Load's hiding by making the form top level and visible again.
            TopLevel = True
            Me.Visible = True
        ElseIf x = "E&xit" Then
            ' Setting the flag first lets FormClosing allow the close that Application.Exit
            ' triggers.
            boolConfirmExit = True
            Application.Exit()
        End If

        Me.cmsDRAREBEXInterface.Close()
    End Sub

    ''' <summary>
    ''' Shows the same notice and runs the same export as the menu's Request item, but here the
    ''' export runs first and the notice stays up five seconds after it, while the menu item waits
    ''' before exporting.
    ''' </summary>
    Private Sub niDRAREBEXInterface_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles niDRAREBEXInterface.DoubleClick
        Dim frmN As New NotifyCreate

        frmN.Show()
        Application.DoEvents()

        _createDRAREBEXFile()

        System.Threading.Thread.Sleep(5000)
        With frmN
            .Hide()
            .Close()
        End With

        frmN = Nothing
    End Sub

    Private Sub DRAREBEXInterface_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Windows shutdown always closes the form. Otherwise it closes only after an exit path has
        ' set boolConfirmExit, and any other close, such as the title bar button, is cancelled and
        ' the window hidden back to the tray.
        If e.CloseReason = CloseReason.WindowsShutDown Then
            e.Cancel = False
        Else
            If boolConfirmExit = True Then
                e.Cancel = False
                ' The tray icon is taken down while the message loop still runs; Mono's NotifyIcon
                ' finalizer would otherwise do it after the loop ends, and throw or hang there.
                niDRAREBEXInterface.Visible = False
            Else
                e.Cancel = True
                Me.Visible = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same select-all behaviour as the other Enter handlers, for the two credential boxes.
    ''' </summary>
    Private Sub txtFile_Server_UserName_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_UserName.Enter
        txtFile_Server_UserName.SelectAll()
    End Sub

    Private Sub txtFile_Server_Password_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFile_Server_Password.Enter
        txtFile_Server_Password.SelectAll()
    End Sub
#End Region

End Class
