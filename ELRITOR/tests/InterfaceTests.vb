Imports System.IO
Imports System.Xml.Linq

Public Class InterfaceTests

    <Fact>
    Public Sub Start_FillsTheBoxesFromTheConfig_AndFollowsTheServiceState()
        ' ShowForm discards the My.Forms instance, so Load runs again and refills every box from
        ' the saved configuration.
        Dim form As DRAREBEXInterface = ShowForm()

        Assert.Equal("localhost,14333", form.txtFile_Server_ServerName.Text)
        Assert.Equal("iAutoFocus", form.txtFile_Server_DatabaseName.Text)
        Assert.Equal("sa", form.txtFile_Server_UserName.Text)
        Assert.Equal("paint", form.txtFile_Server_Password.Text)
        Assert.Equal("PaintShopInterface", form.txtDRAREBEX_Message.Text)
        ' The name has no box on the form, so it is checked through the shared Helpers settings.
        ' The shop-name box must agree with that same settings object.
        Assert.Equal("DRAREBEX", Helpers._holdConfigSettings._DRAREBEXName)
        Assert.Equal(form.txtDRAREBEX_ShopName.Text, Helpers._holdConfigSettings._DRAREBEXShopName)
        ' Nothing has been edited yet, so Save stays off. The service is stopped at this point, so
        ' only Start is enabled.
        Assert.False(form.cmdSaveSettings.Enabled)
        Assert.True(form.cmdStartService.Enabled)
        Assert.False(form.cmdStopService.Enabled)
    End Sub

    <Fact>
    Public Sub Edit_EnablesSave_AndTurnsTestOffOnlyForTheConnectionBoxes()
        Dim form As DRAREBEXInterface = ShowForm()
        ' Test is enabled by hand so the assertions below show which edits turn it off.
        form.cmdTestServerConnection.Enabled = True

        ' Editing the shop name enables Save and leaves Test as it was. Changing the password
        ' turns Test off until the next save.
        form.txtDRAREBEX_ShopName.Text = "Rodeo"
        Assert.True(form.cmdSaveSettings.Enabled)
        Assert.True(form.cmdTestServerConnection.Enabled)

        form.txtFile_Server_Password.Text = "other"
        Assert.False(form.cmdTestServerConnection.Enabled)
    End Sub

    <Fact>
    Public Sub Save_WritesEveryBox_AndCopiesTheConfigForTheService()
        Dim form As DRAREBEXInterface = ShowForm()
        Dim serviceConfig As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ELRITOR_FileCreate.exe.config")
        ' Deleting the service's config first proves that Save writes it anew rather than leaving
        ' an older copy in place.
        File.Delete(serviceConfig)
        ' Ticks make the name unique, so the reload check below cannot pass on a value left by an
        ' earlier run.
        Dim shopName As String = "Rodeo Body Shop " & Date.Now.Ticks
        form.txtDRAREBEX_ShopName.Text = shopName
        form.txtDRAREBEX_DaysPriortoArrival.Text = "3"
        form.txtFile_Server_UserName.Text = "sa"

        form.cmdSaveSettings.PerformClick()

        Assert.False(form.cmdSaveSettings.Enabled)
        ' Save turns itself off and re-enables Test, matching the rule noted in the Test button
        ' comment in ExportTests.
        Assert.True(form.cmdTestServerConnection.Enabled)
        ' Every add element becomes a key/value pair, and exactly 12 keys are expected.
        Dim settings = XDocument.Load(serviceConfig).Descendants("add").ToDictionary(Function(a) a.Attribute("key").Value, Function(a) a.Attribute("value").Value)
        Assert.Equal(12, settings.Count)
        Assert.Equal(shopName, settings("DRAREBEX_ShopName"))
        Assert.Equal("3", settings("DRAREBEX_DaysPriorToArrival"))
        ' The user-name and password boxes are joined into one connection-string fragment.
        Assert.Equal("; UID = sa; Password = paint", settings("Credentials"))
        Assert.Equal(form.txtFile_Server_OutputFileLocation.Text, settings("File_Server_OutputFileLocation"))
        ' A fresh form rereads the configuration, which shows the new name was saved.
        Assert.Equal(shopName, ShowForm().txtDRAREBEX_ShopName.Text)
    End Sub

    <Fact>
    Public Sub OutputFolder_LeavingTheBoxOnAMissingFolder_CreatesItWhenTheUserSaysYes_OrReportsWhyItCannot()
        Dim form As DRAREBEXInterface = ShowForm()
        Dim missing As String = NewFolder()
        form.txtFile_Server_OutputFileLocation.Text = missing
        ' Moving focus away from this box is what triggers the folder check, so focus is put on it
        ' first.
        form.ActiveControl = form.txtFile_Server_OutputFileLocation

        ' Answering No leaves the folder missing, and answering Yes creates it.
        Dim captions = AnswerMessageBoxes(Sub() form.ActiveControl = form.txtFile_Server_ServerName, DialogResult.No)
        Assert.Equal({"Directory Does Not Exist"}, captions)
        Assert.False(Directory.Exists(missing))

        form.ActiveControl = form.txtFile_Server_OutputFileLocation
        AnswerMessageBoxes(Sub() form.ActiveControl = form.txtFile_Server_ServerName, DialogResult.Yes)
        Assert.True(Directory.Exists(missing))

        ' An empty path still asks the question, but then creation fails and a second box reports
        ' it.
        form.txtFile_Server_OutputFileLocation.Text = ""
        form.ActiveControl = form.txtFile_Server_OutputFileLocation
        captions = AnswerMessageBoxes(Sub() form.ActiveControl = form.txtFile_Server_ServerName, DialogResult.Yes)
        Assert.Equal({"Directory Does Not Exist", "Directory Create Error"}, captions)
    End Sub

    <Fact>
    Public Sub Tray_RestoreShowsTheForm_AndClosingOnlyHidesIt()
        Dim form As DRAREBEXInterface = ShowForm()
        form.Visible = False

        ' Restore makes the form visible again and keeps it top-level.
        Raise(form.cmsDRAREBEXInterface, "OnItemClicked", New ToolStripItemClickedEventArgs(form.Restore))
        Assert.True(form.Visible)
        Assert.True(form.TopLevel)

        ' Without boolConfirmExit, Close only hides the form and leaves it undisposed. Once the
        ' flag is set, Close goes through and the tray icon is hidden.
        form.Close()
        Assert.False(form.Visible)
        Assert.False(form.IsDisposed)

        form.boolConfirmExit = True
        form.Close()
        Assert.False(form.niDRAREBEXInterface.Visible)
    End Sub

    <Fact>
    Public Sub ServiceButtons_StartAndStopTheService_AndSaveRestartsItWhenRunning()
        Dim form As DRAREBEXInterface = ShowForm()

        ' Start shows no boxes and leaves the service Running. The buttons then swap, so only Stop
        ' is enabled.
        Assert.Empty(AnswerMessageBoxes(Sub() form.cmdStartService.PerformClick()))
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, form.scELRITOR_Service.Status)
        Assert.False(form.cmdStartService.Enabled)
        Assert.True(form.cmdStopService.Enabled)

        ' The lock file beside the service holds the running process id. A different id after Save
        ' shows that the service was stopped and started again rather than left running.
        Dim lockFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ELRITOR_FileCreate.exe.lock")
        Dim firstProcess As String = File.ReadAllText(lockFile)
        form.txtDRAREBEX_ShopID.Text = CStr(Date.Now.Ticks)
        Assert.Empty(AnswerMessageBoxes(Sub() form.cmdSaveSettings.PerformClick()))
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, form.scELRITOR_Service.Status)
        Assert.NotEqual(firstProcess, File.ReadAllText(lockFile))

        ' Stop returns the service to Stopped and swaps the buttons back.
        Assert.Empty(AnswerMessageBoxes(Sub() form.cmdStopService.PerformClick()))
        Assert.Equal(ServiceProcess.ServiceControllerStatus.Stopped, form.scELRITOR_Service.Status)
        Assert.True(form.cmdStartService.Enabled)
        Assert.False(form.cmdStopService.Enabled)
    End Sub

End Class
