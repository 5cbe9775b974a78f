Imports System.IO
Imports System.Xml.Linq

Public Class ExportTests

    <Fact>
    Public Sub Test_ReportsSuccessWithACompany_FailureWithout_AndAConnectionThatCannotOpen()
        Dim form As DRAREBEXInterface = ShowForm()
        ' NewShop empties CompanyInfo, GenLedger, Vehicle and WorkOrder, then inserts one company
        ' and four ledger rates, so each test starts from the same rows whatever earlier tests
        ' left behind.
        NewShop()
        ' Test sits on the Server tab, and is enabled once the server and database boxes are filled and saved.
        form.tabDRAREBEXFile.SelectedIndex = 1
        ' Setting Enabled directly takes the place of that save, because PerformClick does nothing
        ' on a disabled button.
        form.cmdTestServerConnection.Enabled = True

        ' AnswerMessageBoxes returns the caption of every box the click shows, so this checks that
        ' exactly one box appeared and what it said.
        Assert.Equal({"Database Test Successful"}, AnswerMessageBoxes(Sub() form.cmdTestServerConnection.PerformClick()))

        ' The server still opens here, so this failure comes from finding no company row, which is
        ' a different message from the unreachable database checked below.
        Execute("DELETE FROM CompanyInfo")
        Assert.Equal({"Database Connection Failed"}, AnswerMessageBoxes(Sub() form.cmdTestServerConnection.PerformClick()))

        form.txtFile_Server_DatabaseName.Text = "NoSuchShop"
        ' Editing connection boxes can turn Test off again (see the Edit test in InterfaceTests),
        ' so it is re-enabled before clicking.
        form.cmdTestServerConnection.Enabled = True
        Assert.Equal({"Database Open Error"}, AnswerMessageBoxes(Sub() form.cmdTestServerConnection.PerformClick()))
    End Sub

    <Fact>
    Public Sub SendNow_WritesTheHeaderShopAndOpenOrdersIntoTheOutputFolder_OrReportsADatabaseError()
        Dim form As DRAREBEXInterface = ShowForm()
        NewShop()
        AddOrder(4711, arrived:=Date.Today)

        ' SendNow points the form at a fresh temporary folder, clicks Send Now, asserts that no
        ' message box appeared, and loads the file that was written.
        Dim file As XDocument = SendNow(form)

        ' Single() throws when the element is missing or repeated, so each check also proves there
        ' is exactly one such element.
        Dim protocol As XElement = file.Descendants("Protocol").Single()
        Assert.Equal("PaintShopInterface", protocol.Element("Message").Value)
        Assert.Equal("DRAREBEX", protocol.Element("Name").Value)
        Assert.Equal("1.2.0", protocol.Element("Version").Value)
        Assert.Equal("EltaLio Software AutoFocus", file.Descendants("Product").Single().Element("Name").Value)
        ' This matches the CompanyName that NewShop inserted.
        Assert.Equal("Rodeo Body Shop", file.Descendants("ShopName").Single().Value)
        Assert.Equal("1", file.Descendants("ROCount").Single().Value)
        Assert.Equal("4711", file.Descendants("RONumber").Single().Value)

        ' An export closes its connection once the file is written, so that it can run again.
        Dim export As New fileExport
        export._connectQuery()
        export._createXMLFile()
        export._connectQuery()
        ' After the second query the count is still 1, the single order added above.
        Assert.Equal(1, export.NumberOfWorkOrders_SentInFile)

        form.txtFile_Server_DatabaseName.Text = "NoSuchShop"
        ' A database that cannot be opened shows three boxes, and the list fixes their order as
        ' well as their captions.
        Assert.Equal({"Database Open Error", "Database Error", "DRAREBEX File Error"}, AnswerMessageBoxes(Sub() form.cmdSendDRAREBEXFileNow.PerformClick()))
    End Sub

    <Fact>
    Public Sub Tray_RequestAndDoubleClick_WriteTheExportFile()
        Dim form As DRAREBEXInterface = ShowForm()
        NewShop()
        AddOrder(4711, arrived:=Date.Today)
        Dim file As String = UseNewOutputFolder(form)

        Raise(form.cmsDRAREBEXInterface, "OnItemClicked", New ToolStripItemClickedEventArgs(form.Request))
        Assert.True(IO.File.Exists(file))

        IO.File.Delete(file)
        Raise(form.niDRAREBEXInterface, "OnDoubleClick", EventArgs.Empty)
        Assert.True(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub Export_TakesOpenOrdersWithRefinishHoursThatAreInOrDueByTheDayLimit_AndWritesNoFileWithoutThem()
        Dim form As DRAREBEXInterface = ShowForm()
        NewShop()
        ' The limit is read from the box that Load filled, so the test follows whatever value the
        ' configuration holds.
        Dim days As Integer = CInt(form.txtDRAREBEX_DaysPriortoArrival.Text)
        Dim yesterday As Date = Date.Today.AddDays(-1)
        AddOrder(1, arrived:=yesterday)
        AddOrder(2, started:=yesterday)
        ' With a limit of 3, order 3 is scheduled at today+3 23:00, still inside the last allowed
        ' day, and order 4 at today+4 00:00 falls one day past it.
        AddOrder(3, scheduledIn:=Date.Today.AddDays(days).AddHours(23))
        AddOrder(4, scheduledIn:=Date.Today.AddDays(days + 1))
        ' Orders 5 to 7 arrived in time but are closed, delivered or completed. Order 8 has no
        ' refinish hours, and the last order has a NULL number.
        AddOrder(5, arrived:=yesterday, closed:=yesterday)
        AddOrder(6, arrived:=yesterday, delivered:=yesterday)
        AddOrder(7, arrived:=yesterday, completed:=yesterday)
        AddOrder(8, refinishHours:=0, arrived:=yesterday)
        AddOrder(Nothing, arrived:=yesterday)

        Dim file As XDocument = SendNow(form)

        Assert.Equal("3", file.Descendants("ROCount").Single().Value)
        ' These are string comparisons, which is enough to order single-digit numbers.
        Assert.Equal({"1", "2", "3"}, file.Descendants("RONumber").Select(Function(e) e.Value).OrderBy(Function(n) n))

        ' @p0 = 3 removes orders 1 to 3, and none of the rest qualify, so no file is written and
        ' SendNow returns Nothing without any message box.
        Execute("DELETE FROM WorkOrder WHERE WorkOrderNumber <= @p0", 3)
        Assert.Null(SendNow(form))
    End Sub

    <Fact>
    Public Sub Export_WritesTheShopIDFromThePhone_TheBLAndPMRates_FourDigitYears_AndTheNumberFormats()
        Dim form As DRAREBEXInterface = ShowForm()
        NewShop()
        For Each year As Integer In {95, 7, 30, 2019}
            ' Each order number equals its vehicle year, so the dictionary below finds an order by
            ' the year it was given.
            AddOrder(year, refinishHours:=0.5, arrived:=Date.Today, year:=year)
        Next

        Dim file As XDocument = SendNow(form)

        ' The phone number that NewShop inserted, with every non-digit removed.
        Assert.Equal("5551234567", file.Descendants("ShopID").Single().Value)
        Dim orders = file.Descendants("RO").ToDictionary(Function(o) o.Element("RONumber").Value)
        ' Two-digit years become four digits: 95 gives 1995, while 7 and 30 give 2007 and 2030. A
        ' four-digit year is kept unchanged.
        Assert.Equal("1995", orders("95").Element("ModelYear").Value)
        Assert.Equal("2007", orders("7").Element("ModelYear").Value)
        Assert.Equal("2030", orders("30").Element("ModelYear").Value)
        Assert.Equal("2019", orders("2019").Element("ModelYear").Value)
        Dim order As XElement = orders("95")
        Assert.Equal("Doe, Jane", order.Element("Customer").Value)
        ' Hours of 0.5 are written without a leading zero. Body hours of 3.0 keep one decimal.
        Assert.Equal(".5", order.Element("RefinishLaborHours").Value)
        Assert.Equal("3.0", order.Element("BodyHours").Value)
        Assert.Equal("45.00", order.Element("PaintMaterialsRevenue").Value)
        ' The PM and BL rates come from GenLedger (31.0 and 52.5). The RL and XX rows affect none
        ' of the elements checked here.
        Assert.Equal("31.00", order.Element("PaintMaterialsRate").Value)
        Assert.Equal("52.50", order.Element("BodyLaborRate").Value)
        ' GrandTotal 1234.5 is written with two decimals and no group separator.
        Assert.Equal("1234.50", order.Element("TotalCostOfRepairs").Value)
    End Sub

End Class
