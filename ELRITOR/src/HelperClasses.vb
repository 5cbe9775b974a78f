' Exports open repair orders from a SQL Server database into an XML file in a chosen output
' folder. Connection builds its connection string from the server and database names typed on the
' DRAREBEXInterface form plus a stored credentials setting, and it opens the connection when
' constructed. fileExport shares one Connection, one command and one reader across its methods.
' Its constructor reads the shop name, a digits-only shop ID and three ledger rates. _connectQuery
' counts the qualifying orders and then opens a reader on them, and _createXMLFile walks that
' reader to write one RO element per order. The calls must come in that order, because
' _createXMLFile reads the reader that _connectQuery left open and closes the connection when it
' is done.
Imports System.Object
Imports System.Xml
Imports System.io
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Wraps one SqlConnection that other classes reach directly through the Friend field, and Open and
''' Close are called repeatedly on that same object.
''' </summary>
Public Class Connection
    '***** Class Level Variables *****
    Friend _connection As SqlConnection = Nothing
    Private _connectionString As String = Nothing

    Public Sub New()
        '***** Sub connector to create the sql Connection object and open the connection to the database *****
        _connectionString = "Data Source=" & DRAREBEXInterface.txtFile_Server_ServerName.Text & "; Initial Catalog=" & DRAREBEXInterface.txtFile_Server_DatabaseName.Text & ReadSetting("Credentials")
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            _connection = New SqlConnection(_connectionString)
            ' Errors here are shown to the user and then swallowed, so callers may get an object
            ' whose connection is closed or missing.
            _connection.Open()
        Catch ex As SqlException
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show("There was an error while opening the database, " & ex.Message, "Database Open Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = Cursors.Default
            MessageBox.Show("There was a general exception error while opening the database, " & ex.Message, "Database Open Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Resets the cursor after success; the catch branches reset it before showing their
        ' message, so the dialog isn't shown under a wait cursor.
        System.Windows.Forms.Cursor.Current = Cursors.Default
    End Sub
    Public Sub Close()
        '***** Sub procedure to close the database Connection *****
        _connection?.Close()

    End Sub
    Public Sub Open()
        '***** Sub procedure to Open the database Connection *****
        _connection.Open()

    End Sub
End Class

Public Class fileExport
    '***** Class Level Variables *****
    Private _DRAREBEXConnection As New Connection             'pulls in the Connection class for database Connection
    Private _DRAREBEXCommand As SqlCommand = Nothing          'used to hold the SQL Command to be sent to the database to get records
    Private _DRAREBEXQueryString As String
    ''' <summary>
    ''' Reused for each query; a reader ends when the connection it runs on is closed.
    ''' </summary>
    Private _DRAREBEXDataReader As SqlDataReader = Nothing    'used to hold the data from the database query, holds ALL the records
    Private _PPGXMLFile As XmlTextWriter = Nothing
    Private _ShopName As String
    Private _ShopID As String
    Private _BodyLaborRate As Single
    Private _RefinishLaborRate As Single
    Private _PaintMaterialRate As Single
    Private _ScheduledInLimit As Date
    '***Exposable Class Level Variables
    Private _NumberOfROsSent As Short

    Public ReadOnly Property NumberOfWorkOrders_SentInFile() As Short
        Get
            Return _NumberOfROsSent
        End Get
    End Property

    Public Sub New()
        Try
            _DRAREBEXCommand = New SqlCommand("SELECT CompanyName, PhoneNumb FROM CompanyInfo", _DRAREBEXConnection._connection)
            ' Connection's constructor normally leaves the connection open already, so Open runs
            ' only when that first open did not succeed.
            If _DRAREBEXConnection._connection.State <> ConnectionState.Open Then
                _DRAREBEXConnection.Open()
            End If
            _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader()
            ' If CompanyInfo holds several rows, each row overwrites the one before, so the last
            ' row read supplies the name and ID.
            While _DRAREBEXDataReader.Read
                _ShopName = CStr(CheckDBNull(_DRAREBEXDataReader.Item("CompanyName"), Helpers.ObjectTypes.typeString))
                _ShopID = CStr(CheckDBNull(_DRAREBEXDataReader.Item("PhoneNumb"), Helpers.ObjectTypes.typeString))
                ' Strips phone formatting to form the shop ID, e.g. "(12) 345-6789" becomes
                ' "123456789".
                _ShopID = _ShopID.Replace("-", "")
                _ShopID = _ShopID.Replace("(", "")
                _ShopID = _ShopID.Replace(")", "")
                _ShopID = _ShopID.Replace(" ", "")
            End While

            ' Closing ends the first reader; a second reader can't be opened on the connection
            ' while the first is still open.
            _DRAREBEXConnection.Close()
            _DRAREBEXCommand.CommandText = "SELECT GLCode, GLRate FROM GenLedger"
            _DRAREBEXConnection.Open()
            _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader
            While _DRAREBEXDataReader.Read
                If Not IsDBNull(_DRAREBEXDataReader.Item("GLCode")) Then
                    ' Only the BL, PM and RL codes are used and other codes are skipped; a code
                    ' that never appears leaves its rate at the Single default of zero.
                    Select Case CheckDBNull(_DRAREBEXDataReader.Item("GLCode"), Helpers.ObjectTypes.typeString)
                        Case "BL"
                            _BodyLaborRate = CheckDBNull(_DRAREBEXDataReader.Item("GLRate"), Helpers.ObjectTypes.typeSingle)
                        Case "PM"
                            _PaintMaterialRate = CheckDBNull(_DRAREBEXDataReader.Item("GLRate"), Helpers.ObjectTypes.typeSingle)
                        Case "RL"
                            _RefinishLaborRate = CheckDBNull(_DRAREBEXDataReader.Item("GLRate"), Helpers.ObjectTypes.typeSingle)
                    End Select
                End If
            End While
            _DRAREBEXConnection.Close()
        Catch exe As SqlException
            MessageBox.Show("An error occurred while attempting to open and read from the Company Info database." & vbNewLine & exe.Message, "Database Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw
        Catch ex As Exception
            MessageBox.Show("A general exception has occurred while attempting to read from the Company Info database." & vbNewLine & ex.Message, "General Exception Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw
        Finally
            ' The error is passed on, so that no file is written without the shop's name and
            ' rates, and the connection is not left open.
            _DRAREBEXConnection.Close()
        End Try
    End Sub
    Friend Sub _connectQuery()
        Dim DaysPriorToArrival As Integer = _holdConfigSettings._DRAREBEXDaysPriorToArrival
        ' The limit is the last second of the day N days from today: a setting of 0 means 23:59:59
        ' today, and a setting of 2 means 23:59:59 the day after tomorrow.
        _ScheduledInLimit = DateAdd(DateInterval.Day, DaysPriorToArrival, Today()).Add(New TimeSpan(23, 59, 59))
        ' Keeps orders that are not closed, delivered or completed and that have arrived, started,
        ' or are scheduled in by the limit without having arrived; they must also have refinish
        ' hours and a positive work order number. Vehicle joins WorkOrder on WOID = EntryNumber,
        ' and both * lists let the writer read any column by name.
        _DRAREBEXQueryString = "SELECT Vehicle.*, WorkOrder.* " & _
                          "FROM Vehicle, WorkOrder WHERE Closed IS NULL AND Delivered IS NULL AND Completed IS NULL " & _
                          "AND (Arrived IS NOT NULL OR Started IS NOT NULL OR (ScheduledIn <= @ScheduledInLimit AND Arrived IS NULL)) " & _
                          "AND WorkOrder.RefinishHours >0 " & _
                          "AND WorkOrder.WorkOrderNumber > 0 " & _
                          "AND Vehicle.WOID = WorkOrder.EntryNumber"
        Try
            ' The query runs twice: CountROs counts the rows so that ROCount can be written ahead
            ' of the orders, and then the reader is opened again for writing.
            _NumberOfROsSent = CountROs(_DRAREBEXQueryString)
            ' When nothing qualifies, no new reader is opened; _createXMLFile checks the same
            ' count so it skips reading.
            If _NumberOfROsSent > 0 Then
                _DRAREBEXCommand = New SqlCommand(_DRAREBEXQueryString, _DRAREBEXConnection._connection)
                _DRAREBEXCommand.Parameters.AddWithValue("@ScheduledInLimit", _ScheduledInLimit)
                ' CountROs closed the connection, so it is reopened here and stays open until the
                ' Finally in _createXMLFile closes it.
                _DRAREBEXConnection.Open()
                _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader()
            End If
        Catch sqlExe As SqlException
            ' The connection is closed before the error is passed on, so no half-used reader keeps
            ' it busy.
            _DRAREBEXConnection.Close()
            Throw sqlExe
        Catch exe As Exception
            _DRAREBEXConnection.Close()
            Throw exe
        End Try

    End Sub ' Query the database for the open work orders, creates the SQL Command and the SQL DataReader objects for use in the _createXMLFile method
    Friend Sub _createXMLFile()
        Try
            ' Writes to a fixed file name in the output folder from the form, replacing any
            ' earlier file of that name.
            _PPGXMLFile = New XmlTextWriter(IO.Path.Combine(DRAREBEXInterface.txtFile_Server_OutputFileLocation.Text, "DRAREBEXPaint.xml"), System.Text.Encoding.UTF8)

            With _PPGXMLFile
                .WriteStartDocument()
                .WriteComment("This is the DRAREBEX SELLEVEL output file in XML format")
                .Formatting = Formatting.Indented

                .WriteStartElement("DRAREBEX")
                    .WriteStartElement("Header")
                        .WriteStartElement("Protocol")
                            .WriteElementString("Message", ReadSetting("DRAREBEX_Message"))
                            .WriteElementString("Name", ReadSetting("DRAREBEX_Name"))
                            .WriteElementString("Version", ReadSetting("DRAREBEX_Version"))
                        .WriteEndElement()
                        .WriteStartElement("Transaction")
                            ' A fresh upper-cased GUID identifies each generated file.
                            .WriteElementString("TransactionID", UCase(Guid.NewGuid.ToString))
                            .WriteElementString("TransactionDate", Now.ToString("yyy-MM-ddTHH:mm:ss"))
                        .WriteEndElement()
                        .WriteStartElement("Product")
                            .WriteElementString("Name", ReadSetting("DRAREBEX_PartnerName"))
                        .WriteEndElement()
                    .WriteEndElement()
                    .WriteStartElement("DataInterface")
                        .WriteStartElement("ROData")
                            .WriteStartElement("ShopInfo")
                                .WriteElementString("ShopID", _ShopID)
                                .WriteElementString("ShopName", _ShopName)
                            .WriteEndElement()
                            .WriteStartElement("RepairOrders")
                                ' Comes from the earlier counting pass, because it is written
                                ' before any row is read.
                                .WriteElementString("ROCount", CStr(_NumberOfROsSent))
                                ' This guard matches the one in _connectQuery: with a count of
                                ' zero, no reader was opened for the order query, so only ROCount
                                ' 0 is written.
                                If _NumberOfROsSent > 0 Then
                                    Do While _DRAREBEXDataReader.Read
                                        .WriteStartElement("RO") 'big element
                                        ' Each reader row becomes one RO element, with its fields
                                        ' in this fixed order.
                                        .WriteElementString("RONumber", CStr(CheckDBNull(_DRAREBEXDataReader.Item("WorkOrderNumber"), Helpers.ObjectTypes.typeString)))
                                        .WriteElementString("ROStatus", "Open")
                                        .WriteElementString("Customer", CheckDBNull(_DRAREBEXDataReader.Item("ContactLastName"), Helpers.ObjectTypes.typeString) & ", " & CheckDBNull(_DRAREBEXDataReader.Item("ContactFirstName"), Helpers.ObjectTypes.typeString))
                                        .WriteElementString("ROPainterNotes", "")
                                        .WriteElementString("LicensePlateNum", CStr(CheckDBNull(_DRAREBEXDataReader.Item("PlateNumber"), Helpers.ObjectTypes.typeString)))
                                        .WriteElementString("VIN", CStr(CheckDBNull(_DRAREBEXDataReader.Item("VIN"), Helpers.ObjectTypes.typeString)))
                                        ' Years of one to three characters are treated as short
                                        ' years: a value above 30 goes to the 1900s and any other
                                        ' value to the 2000s. So 98 gives "1998" and 5 gives
                                        ' "2005" through the "00" format. A DBNull Year converts
                                        ' to an empty string of length 0 and takes the Else branch
                                        ' with four-digit years.
                                        If _DRAREBEXDataReader.Item("Year").ToString.Length < 4 And _DRAREBEXDataReader.Item("Year").ToString.Length > 0 Then
                                            If CheckDBNull(_DRAREBEXDataReader.Item("Year"), Helpers.ObjectTypes.typeInterger) > 30 Then
                                                .WriteElementString("ModelYear", "19" & CInt(CheckDBNull(_DRAREBEXDataReader.Item("Year"), Helpers.ObjectTypes.typeInterger)).ToString("00"))
                                            Else
                                                .WriteElementString("ModelYear", "20" & CInt(CheckDBNull(_DRAREBEXDataReader.Item("Year"), Helpers.ObjectTypes.typeInterger)).ToString("00"))
                                            End If
                                        Else
                                            .WriteElementString("ModelYear", CStr(CheckDBNull(_DRAREBEXDataReader.Item("Year"), Helpers.ObjectTypes.typeInterger)))
                                        End If
                                        .WriteElementString("MakeDesc", CStr(CheckDBNull(_DRAREBEXDataReader.Item("Make"), Helpers.ObjectTypes.typeString)))
                                        .WriteElementString("ModelName", CStr(CheckDBNull(_DRAREBEXDataReader.Item("Model"), Helpers.ObjectTypes.typeString)))
                                        .WriteElementString("OEMColorCode", CStr(CheckDBNull(_DRAREBEXDataReader.Item("PaintCode"), Helpers.ObjectTypes.typeString)))
                                        ' "#.0" keeps one decimal and drops a leading zero: 2.5
                                        ' gives "2.5", 0.5 gives ".5" and zero gives ".0".
                                        .WriteElementString("RefinishLaborHours", CSng(CheckDBNull(_DRAREBEXDataReader.Item("RefinishHours"), Helpers.ObjectTypes.typeSingle)).ToString("#.0"))
                                        .WriteElementString("InsuranceCompanyName", CStr(CheckDBNull(_DRAREBEXDataReader.Item("InsuranceDescriptionL1"), Helpers.ObjectTypes.typeString)))
                                        .WriteElementString("EstimatorName", CStr(CheckDBNull(_DRAREBEXDataReader.Item("ServiceRep"), Helpers.ObjectTypes.typeString)))
                                        ' "#0.00" always keeps the units digit and two decimals:
                                        ' zero gives "0.00" and 12.5 gives "12.50".
                                        .WriteElementString("PaintMaterialsRevenue", CSng(CheckDBNull(_DRAREBEXDataReader.Item("PaintMaterial"), Helpers.ObjectTypes.typeSingle)).ToString("#0.00"))
                                        ' The rates come from the ledger read in the constructor
                                        ' and are the same in every RO element.
                                        .WriteElementString("PaintMaterialsRate", CSng(CheckDBNull(_PaintMaterialRate, Helpers.ObjectTypes.typeSingle)).ToString("#0.00"))
                                        .WriteElementString("BodyHours", CSng(CheckDBNull(_DRAREBEXDataReader.Item("BodyHours"), Helpers.ObjectTypes.typeSingle)).ToString("#.0"))
                                        .WriteElementString("BodyLaborRate", CSng(CheckDBNull(_BodyLaborRate, Helpers.ObjectTypes.typeSingle)).ToString("#0.00"))
                                        .WriteElementString("TotalCostOfRepairs", CSng(CheckDBNull(_DRAREBEXDataReader.Item("GrandTotal"), Helpers.ObjectTypes.typeSingle)).ToString("#0.00"))
                                        .WriteEndElement() 'close writing the final RO element.
                                    Loop
                                End If
                            .WriteEndElement() 'close the repair orders element
                        .WriteEndElement() 'end writing the ROData Element
                    .WriteEndElement() ' end writing the Data Interface element
                .WriteEndElement() 'end writing the DRAREBEX Element
                ' WriteEndDocument also closes any elements still open.
                .WriteEndDocument()
            End With
        Catch exe As XmlException
            MessageBox.Show("There was an XML exception while writing the xml file to the output directory." & ControlChars.NewLine & exe.Message)
        Catch exe As Exception
            MessageBox.Show("There was a general exception while writing the xml file to the output directory." & ControlChars.NewLine & exe.Message)
        Finally
            ' The writer is flushed and closed even after an error, so a partly written file stays
            ' on disk. Closing the connection ends the order reader.
            If Not (_PPGXMLFile Is Nothing) Then
                ' The null check covers the case where the XmlTextWriter constructor itself
                ' failed, such as on an invalid folder path.
                With _PPGXMLFile
                    .Flush()
                    .Close()
                End With
            End If
            _DRAREBEXConnection.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Counts rows by reading the whole result set, with the same parameter value that
    ''' _connectQuery binds, so both passes use the same limit.
    ''' </summary>
    Private Function CountROs(ByVal _queryString As String) As Short
        '--- this function is used to pull the number of open ROs that will be pulled and reported against for this scheduled run
        '****Function level veriable ONLY****
        Dim _NumberOfReads As Short = 0
        '------------------------------------
        '---------------------------------------------------------------------------------------------
        Try
            _DRAREBEXCommand = New SqlCommand(_queryString, _DRAREBEXConnection._connection)
            _DRAREBEXCommand.Parameters.AddWithValue("@ScheduledInLimit", _ScheduledInLimit)
            ' Open is called without a state check, so the connection must be closed on entry; the
            ' constructor's Finally leaves it closed.
            _DRAREBEXConnection.Open()
            _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader()
            Do While _DRAREBEXDataReader.Read
                _NumberOfReads += 1
            Loop
            ' On an exception this close is skipped, and the catch in _connectQuery closes the
            ' connection instead.
            _DRAREBEXConnection.Close()
            Return _NumberOfReads
        Catch sqlexe As SqlException
            Throw sqlexe
        Catch ex As Exception
            Throw ex
        End Try
    End Function
End Class
