/*
 * Runs the service's timer handler against a database that is reset before each test, then checks
 * the XML file the handler leaves in a temporary folder. The constructor empties the four tables,
 * adds one company row, removes any earlier file and points File_Server_OutputFileLocation at the
 * shared folder, so every test starts from the same state. Tick calls the handler directly,
 * without starting the service or its timer, and loads the file it wrote. The settings test moves
 * the configuration file aside and always moves it back.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

namespace ELRITOR_FileCreate
{
    public class FileCreateServiceTests
    {
        // One folder for all tests: Mono's RefreshSection keeps the settings read first.
        private static readonly string _outputFolder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());

        /// <summary>
        /// xUnit builds a new instance for each test, so this reset runs before every test;
        /// deleting the file keeps Tick from loading one written by an earlier test.
        /// </summary>
        public FileCreateServiceTests()
        {
            Directory.CreateDirectory(_outputFolder);
            File.Delete(Path.Combine(_outputFolder, "DRAREBEXPaint.xml"));
            Helpers.WriteSetting("File_Server_OutputFileLocation", _outputFolder);
            Execute("DELETE FROM CompanyInfo; DELETE FROM GenLedger; DELETE FROM Vehicle; DELETE FROM WorkOrder");
            Execute("INSERT INTO CompanyInfo (CompanyName, PhoneNumb) VALUES (@p0, @p1)", "Rodeo Body Shop", "(555) 123-4567");
        }

        private static void Execute(string sql, params object[] values)
        {
            Connection connection = new Connection();
            using (SqlCommand command = new SqlCommand(sql, connection._connection))
            {
                for (int i = 0; i < values.Length; i++)
                {
                    command.Parameters.AddWithValue("@p" + i, values[i]);
                }
                command.ExecuteNonQuery();
            }
            connection.Close();
        }

        private XDocument Tick()
        {
            new FileCreateService()._fileTimer_Elapsed(null, null);
            return XDocument.Load(Path.Combine(_outputFolder, "DRAREBEXPaint.xml"));
        }

        [Fact]
        public void Tick_WritesTheOpenOrdersWithTwoDigitModelYears()
        {
            Execute("INSERT INTO WorkOrder (EntryNumber, WorkOrderNumber, Arrived, RefinishHours) VALUES (@p0, @p1, @p2, @p3)", 1, 4711, DateTime.Today, 2.5);
            // Year 7 is stored as given; the test expects the export to print it as 2007.
            Execute("INSERT INTO Vehicle (WOID, Year, Make) VALUES (@p0, @p1, @p2)", 1, 7, "Honda");

            XDocument file = Tick();

            // The phone number "(555) 123-4567" is expected to come out as the ShopID with every
            // non-digit removed: 5551234567.
            Assert.Equal("5551234567", file.Descendants("ShopID").Single().Value);
            Assert.Equal("1", file.Descendants("ROCount").Single().Value);
            XElement order = file.Descendants("RO").Single();
            Assert.Equal("4711", order.Element("RONumber").Value);
            Assert.Equal("2007", order.Element("ModelYear").Value);
            Assert.Equal("Honda", order.Element("MakeDesc").Value);

            // An export closes its connection once the file is written, so that it can run again.
            fileExport export = new fileExport();
            export._connectQuery();
            export._createXMLFile();
            export._connectQuery();
            Assert.Equal(1, export.NumberOfWorkOrders_SentInFile);
        }

        [Fact]
        public void Tick_WithNoQualifyingOrder_StillWritesTheFileWithROCountZero()
        {
            // Closed is set to the arrival day, so the one order is not open and the file must
            // list none.
            Execute("INSERT INTO WorkOrder (EntryNumber, WorkOrderNumber, Arrived, Closed, RefinishHours) VALUES (@p0, @p1, @p2, @p2, @p3)", 1, 4711, DateTime.Today, 2.5);
            Execute("INSERT INTO Vehicle (WOID, Year) VALUES (@p0, @p1)", 1, 2019);

            XDocument file = Tick();

            Assert.Equal("PaintShopInterface", file.Descendants("Message").Single().Value);
            Assert.Equal("0", file.Descendants("ROCount").Single().Value);
            Assert.Empty(file.Descendants("RO"));
        }

        [Fact]
        public void Settings_WithoutTheConfigFile_WriteSettingThrows_AndRemoveSettingReturns()
        {
            string config = typeof(Helpers).Assembly.Location + ".config";
            File.Move(config, config + ".away");
            try
            {
                // Without the file, writing a setting must throw InvalidOperationException, while
                // removing one must return quietly, since any exception there fails the test.
                Assert.Throws<InvalidOperationException>(() => Helpers.WriteSetting("DRAREBEX_Name", "DRAREBEX"));
                Helpers.RemoveSetting("DRAREBEX_Name");
            }
            finally
            {
                // Putting the file back in finally keeps the settings for tests that run later,
                // even when an assertion fails.
                File.Move(config + ".away", config);
            }
        }
    }
}
