/*
 * Exports open repair orders from a SQL Server shop database to an XML file. Connection builds its
 * connection string from app settings and opens it at once, logging errors without rethrowing
 * them. fileExport shares that one connection across its steps, along with one command field and
 * one reader field. The steps must run in order: the constructor loads the shop name, the shop ID
 * and the rates; _connectQuery counts the qualifying work orders and, when there are any, leaves a
 * reader open on them; _createXMLFile streams those rows into the file and then closes everything.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Xml;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace ELRITOR_FileCreate
{
    public class Connection
    {
        private string _connectionString;

        internal SqlConnection _connection;

        public Connection()
        {
            // Credentials is appended with no separator, so that setting must begin with its own
            // semicolon, e.g. "; Integrated Security=True".
            _connectionString = "Data Source=" + Helpers.ReadSetting("File_Server_ServerName") + "; Initial Catalog=" + Helpers.ReadSetting("File_Server_DatabaseName") + Helpers.ReadSetting("Credentials");
            // Errors are only logged, so the object is built either way: _connection stays null if
            // the string cannot be parsed, and stays closed if opening fails.
            try
            {
                _connection = new SqlConnection(_connectionString);

                _connection.Open();
            }
            catch (SqlException ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an error while opening the database, " + ex.Message);
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was a general exception error while opening the database, " + ex.Message);
            }
        }

        public void Close()
        {
            // _connection is null when the connection string could not be parsed.
            _connection?.Close();
        }

        public void Open()
        {
            // Needs a non-null _connection. SqlConnection.Open throws InvalidOperationException on
            // a connection that is already open, so callers reopen only after Close.
            _connection.Open();
        }
    }

    public class fileExport
    {
        private Connection _DRAREBEXConnection;
        private SqlCommand _DRAREBEXCommand;
        private string _DRAREBEXQueryString;
        /// <summary>
        /// Reassigned by the constructor, CountROs and _connectQuery; _createXMLFile reads
        /// whichever reader _connectQuery left open.
        /// </summary>
        private SqlDataReader _DRAREBEXDataReader;
        private XmlTextWriter _PPGXMLFile;
        private DateTime _ScheduledLimit;

        private short _NumberOfROsSent;

        private string _ShopName;
        private string _ShopID;

        private float _BodyLaborRate;
        private float _RefinishLaborRate;
        private float _PaintMaterialRate;

        public short NumberOfWorkOrders_SentInFile
        {
            get
            {
                // Zero until _connectQuery has run; after that it holds the count taken by
                // CountROs, which is also written as ROCount.
                return _NumberOfROsSent;
            }
        }

        public fileExport()
        {
            _DRAREBEXConnection = new Connection();

            try
            {
                _DRAREBEXCommand = new SqlCommand("SELECT CompanyName, PhoneNumb FROM CompanyInfo", _DRAREBEXConnection._connection);
                // The Connection constructor normally opens the link already, and this check
                // avoids a second Open. A null _connection fails here and is logged and rethrown
                // by the general handler.
                if (_DRAREBEXConnection._connection.State != ConnectionState.Open)
                {
                    _DRAREBEXConnection.Open();
                }

                _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader();
                // With several CompanyInfo rows the last one wins; with none, _ShopName and
                // _ShopID stay null.
                while (_DRAREBEXDataReader.Read())
                {
                    _ShopName = Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["CompanyName"], Helpers.ObjectTypes.typeString));
                    _ShopID = Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["PhoneNumb"], Helpers.ObjectTypes.typeString));
                    // The phone number becomes the shop ID with dashes, brackets and spaces
                    // removed, e.g. "(555) 123-4567" gives "5551234567".
                    _ShopID = _ShopID.Replace("-", "");
                    _ShopID = _ShopID.Replace("(", "");
                    _ShopID = _ShopID.Replace(")", "");
                    _ShopID = _ShopID.Replace(" ", "");
                }

                // Closing here ends the first reader, so the reused command can run its next query
                // on the reopened connection.
                _DRAREBEXConnection.Close();

                _DRAREBEXCommand.CommandText = "SELECT GLCode, GLRate FROM GenLedger";
                _DRAREBEXConnection.Open();

                _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader();

                while (_DRAREBEXDataReader.Read())
                {
                    if (!Information.IsDBNull(_DRAREBEXDataReader["GLCode"]))
                    {
                        // Only the codes BL, PM and RL are used. A rate whose code has no row
                        // stays 0, and a DBNull rate becomes 0.
                        switch (Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["GLCode"])))
                        {
                            case "BL":
                                _BodyLaborRate = Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["GLRate"], Helpers.ObjectTypes.typeSingle));
                                break;
                            case "PM":
                                _PaintMaterialRate = Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["GLRate"], Helpers.ObjectTypes.typeSingle));
                                break;
                            case "RL":
                                _RefinishLaborRate = Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["GLRate"], Helpers.ObjectTypes.typeSingle));
                                break;
                        }
                    }
                }

                _DRAREBEXConnection.Close();
            }
            catch (SqlException ex)
            {
                EventLog.WriteEntry("ELRITORLog", "An error occurred while attempting to open and read frim the Company Info Database." + "\r\n" + ex.Message);
                throw;
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "An error occurred while attempting to read from the Company Infor database." + "\r\n" + ex.Message);
                throw;
            }
            finally
            {
                // The connection is closed on every path. An error is passed on, so that no file
                // is written without the shop's name and rates.
                _DRAREBEXConnection.Close();
            }
        }

        internal void _connectQuery()
        {
            int _days = Conversions.ToInteger(Helpers.ReadSetting("DRAREBEX_DaysPriorToArrival"));
            // The limit is the last second of the day that lies the given number of days from
            // today, e.g. with 2 it is 23:59:59 on the day after tomorrow.
            _ScheduledLimit = DateAndTime.Today.AddDays(_days).Add(new TimeSpan(23, 59, 59));

            // Matches work orders that are not completed, closed or delivered, and that have
            // arrived, have started, or are scheduled in by the limit without having arrived. They
            // must also have refinish hours above zero and a work-order number, and each is joined
            // to its Vehicle row by WOID = EntryNumber.
            _DRAREBEXQueryString = "SELECT Vehicle.*, WorkOrder.* FROM Vehicle, WorkOrder WHERE Completed IS NULL AND Closed IS NULL AND Delivered IS NULL " +
                              "AND (Arrived IS NOT NULL OR Started IS NOT NULL OR (ScheduledIn <= @ScheduledLimit AND Arrived IS NULL)) AND WorkOrder.RefinishHours >0 " +
                              "AND WorkOrder.WorkOrderNumber IS NOT NULL " +
                              "AND Vehicle.WOID = WorkOrder.EntryNumber";

            try
            {
                // The query runs twice: once here only to count rows, and again below to read
                // them, because ROCount is written ahead of the rows.
                _NumberOfROsSent = CountROs(_DRAREBEXQueryString);

                // With no matches, no reader is opened, the connection stays closed, and
                // _createXMLFile writes a RepairOrders element with no RO entries.
                if (_NumberOfROsSent > 0)
                {
                    _DRAREBEXCommand = new SqlCommand(_DRAREBEXQueryString, _DRAREBEXConnection._connection);
                    _DRAREBEXCommand.Parameters.Add("@ScheduledLimit", SqlDbType.DateTime).Value = _ScheduledLimit;
                    // The connection stays open with the reader after this method returns, and
                    // _createXMLFile closes it.
                    _DRAREBEXConnection.Open();

                    _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader();
                }
            }
            catch (SqlException ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an SQL exception while attempting to connect to the database." + "\r\n" + ex.Message);
                // CountROs does not close the connection on error, so it is closed here before the
                // error is passed on.
                _DRAREBEXConnection.Close();
                throw;
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an exception while attempting to connect to the database." + "\r\n" + ex.Message);
                _DRAREBEXConnection.Close();
                throw;
            }
        }

        internal void _createXMLFile()
        {
            try
            {
                // XmlTextWriter creates the file, replacing any file of the same name, in the
                // folder named by the File_Server_OutputFileLocation setting.
                _PPGXMLFile = new XmlTextWriter(Path.Combine(Helpers.ReadSetting("File_Server_OutputFileLocation"), "DRAREBEXPaint.xml"), System.Text.Encoding.UTF8);

                _PPGXMLFile.WriteStartDocument();
                _PPGXMLFile.WriteComment("This is the DRAREBEX SELLEVEL output file in XML format");
                // Takes effect only for output written after this call, so the declaration and the
                // comment are not affected.
                _PPGXMLFile.Formatting = Formatting.Indented;

                _PPGXMLFile.WriteStartElement("DRAREBEX");
                _PPGXMLFile.WriteStartElement("Header");

                _PPGXMLFile.WriteStartElement("Protocol");
                _PPGXMLFile.WriteElementString("Message", Helpers.ReadSetting("DRAREBEX_Message"));
                _PPGXMLFile.WriteElementString("Name", Helpers.ReadSetting("DRAREBEX_Name"));
                _PPGXMLFile.WriteElementString("Version", Helpers.ReadSetting("DRAREBEX_Version"));
                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteStartElement("Transaction");
                // A new upper-case GUID for each file.
                _PPGXMLFile.WriteElementString("TransactionID", Strings.UCase(Guid.NewGuid().ToString()));
                // "yyy" prints the year with at least three digits, so a four-digit year appears
                // in full; T is copied as a literal.
                _PPGXMLFile.WriteElementString("TransactionDate", DateAndTime.Now.ToString("yyy-MM-ddTHH:mm:ss"));
                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteStartElement("Product");
                _PPGXMLFile.WriteElementString("Name", Helpers.ReadSetting("DRAREBEX_PartnerName"));
                _PPGXMLFile.WriteEndElement();
                // Closes Header.
                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteStartElement("DataInterface");
                _PPGXMLFile.WriteStartElement("ROData");
                _PPGXMLFile.WriteStartElement("ShopInfo");
                _PPGXMLFile.WriteElementString("ShopID", _ShopID);
                _PPGXMLFile.WriteElementString("ShopName", _ShopName);
                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteStartElement("RepairOrders");
                // ROCount is the number counted by CountROs, not a count of the rows written
                // below.
                _PPGXMLFile.WriteElementString("ROCount", Conversions.ToString(_NumberOfROsSent));
                if (_NumberOfROsSent > 0)
                {
                    // Reads the rows left open by _connectQuery, and each row becomes one RO
                    // element.
                    while (_DRAREBEXDataReader.Read())
                    {
                        _PPGXMLFile.WriteStartElement("RO");

                        _PPGXMLFile.WriteElementString("RONumber", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["WorkOrderNumber"], Helpers.ObjectTypes.typeString)));
                        _PPGXMLFile.WriteElementString("ROStatus", "Open");
                        // Written as last name, comma, first name. DBNull parts become empty, so a
                        // row with neither name gives ", ".
                        _PPGXMLFile.WriteElementString("Customer", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["ContactLastName"], Helpers.ObjectTypes.typeString)) + ", " + Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["ContactFirstName"], Helpers.ObjectTypes.typeString)));
                        _PPGXMLFile.WriteElementString("ROPainterNotes", "");
                        _PPGXMLFile.WriteElementString("LicensePlateNum", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["PlateNumber"], Helpers.ObjectTypes.typeString)));
                        _PPGXMLFile.WriteElementString("VIN", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["VIN"], Helpers.ObjectTypes.typeString)));
                        if (_DRAREBEXDataReader["Year"].ToString().Length < 4 && _DRAREBEXDataReader["Year"].ToString().Length > 0)
                        {
                            // A year of one to three characters is read as a two-digit year, with
                            // 30 as the pivot: 45 becomes "1945", 12 becomes "2012" and 7 becomes
                            // "2007". Four-character years and empty values are written as they are.
                            if (Operators.ConditionalCompareObjectGreater(Helpers.CheckDBNull(_DRAREBEXDataReader["Year"], Helpers.ObjectTypes.typeInterger), 30, false))
                            {
                                _PPGXMLFile.WriteElementString("ModelYear", "19" + Conversions.ToInteger(Helpers.CheckDBNull(_DRAREBEXDataReader["Year"], Helpers.ObjectTypes.typeInterger)).ToString("00"));
                            }
                            else
                            {
                                _PPGXMLFile.WriteElementString("ModelYear", "20" + Conversions.ToInteger(Helpers.CheckDBNull(_DRAREBEXDataReader["Year"], Helpers.ObjectTypes.typeInterger)).ToString("00"));
                            }
                        }
                        else
                        {
                            // A DBNull year has an empty string form, so it lands here, where
                            // CheckDBNull turns it into 0 and "0" is written.
                            _PPGXMLFile.WriteElementString("ModelYear", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["Year"], Helpers.ObjectTypes.typeInterger)));
                        }
                        _PPGXMLFile.WriteElementString("MakeDesc", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["Make"], Helpers.ObjectTypes.typeString)));
                        _PPGXMLFile.WriteElementString("ModelName", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["Model"], Helpers.ObjectTypes.typeString)));
                        _PPGXMLFile.WriteElementString("OEMColorCode", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["PaintCode"], Helpers.ObjectTypes.typeString)));
                        // The format "#.0" keeps one decimal and drops a leading zero: 12.34 gives
                        // "12.3", and 0 gives ".0".
                        _PPGXMLFile.WriteElementString("RefinishLaborHours", Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["RefinishHours"], Helpers.ObjectTypes.typeSingle)).ToString("#.0"));
                        _PPGXMLFile.WriteElementString("InsuranceCompanyName", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["InsuranceDescriptionL1"], Helpers.ObjectTypes.typeString)));
                        _PPGXMLFile.WriteElementString("EstimatorName", Conversions.ToString(Helpers.CheckDBNull(_DRAREBEXDataReader["ServiceRep"], Helpers.ObjectTypes.typeString)));
                        // "#0.00" always shows two decimals and at least one integer digit: 45.5
                        // gives "45.50", and 0 gives "0.00".
                        _PPGXMLFile.WriteElementString("PaintMaterialsRevenue", Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["PaintMaterial"], Helpers.ObjectTypes.typeSingle)).ToString("#0.00"));
                        // The rate fields are floats and never DBNull, so CheckDBNull passes them
                        // through; they are the same for every row.
                        _PPGXMLFile.WriteElementString("PaintMaterialsRate", Conversions.ToSingle(Helpers.CheckDBNull(_PaintMaterialRate, Helpers.ObjectTypes.typeSingle)).ToString("#0.00"));
                        _PPGXMLFile.WriteElementString("BodyHours", Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["BodyHours"], Helpers.ObjectTypes.typeSingle)).ToString("#.0"));
                        _PPGXMLFile.WriteElementString("BodyLaborRate", Conversions.ToSingle(Helpers.CheckDBNull(_BodyLaborRate, Helpers.ObjectTypes.typeSingle)).ToString("#0.00"));
                        _PPGXMLFile.WriteElementString("TotalCostOfRepairs", Conversions.ToSingle(Helpers.CheckDBNull(_DRAREBEXDataReader["GrandTotal"], Helpers.ObjectTypes.typeSingle)).ToString("#0.00"));

                        _PPGXMLFile.WriteEndElement();
                    }
                }
                // These closing calls pair with RepairOrders, ROData, DataInterface and DRAREBEX, in
                // that order.
                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteEndElement();
                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteEndElement();

                _PPGXMLFile.WriteEndDocument();
            }
            catch (XmlException ex)
            {
                // Errors end here: they are logged but not rethrown, so the method returns
                // normally after a failure.
                EventLog.WriteEntry("ELRITORLog", "There was an XML exception while writing the xml file to the output directory." + "\r\n" + ex.Message);
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was a general exception while writing the xml file to the output directory." + "\r\n" + ex.Message);
            }
            finally
            {
                // The writer is flushed and closed even after an error, so a partly written file
                // can be left in the output folder. Closing the connection ends the order reader.
                if (_PPGXMLFile != null)
                {
                    _PPGXMLFile.Flush();
                    _PPGXMLFile.Close();
                }
                _DRAREBEXConnection.Close();
            }
        }

        private short CountROs(string _queryString)
        {
            // Counts by reading every row, using the same query text and parameter as the later
            // read.
            short numRos = 0;
            try
            {
                _DRAREBEXCommand = new SqlCommand(_queryString, _DRAREBEXConnection._connection);
                _DRAREBEXCommand.Parameters.Add("@ScheduledLimit", SqlDbType.DateTime).Value = _ScheduledLimit;
                // Opens the connection that the constructor left closed; it is closed again once
                // counting is done.
                _DRAREBEXConnection.Open();

                _DRAREBEXDataReader = _DRAREBEXCommand.ExecuteReader();

                while (_DRAREBEXDataReader.Read())
                {
                    // More than 32767 matching rows overflows the short and throws. That exception
                    // is caught below, logged and passed on, so no file is written.
                    checked
                    {
                        numRos++;
                    }
                }

                _DRAREBEXConnection.Close();
                return numRos;
            }
            catch (SqlException ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an error while counting the returned records." + "\r\n" + ex.Message);
                throw;
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an exception while counting the returned records." + "\r\n" + ex.Message);
                throw;
            }
        }
    }
}
