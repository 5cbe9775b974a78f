using System;
using System.Diagnostics;
using System.ServiceProcess;
using System.Timers;
using Microsoft.VisualBasic.CompilerServices;

namespace ELRITOR_FileCreate
{
    /// <summary>
    /// This is the ELRITOR_FileCreate service. Every File_Frequency_SendFileEveryXMinutes minutes it
    /// writes DRAREBEXPaint.xml from the database into File_Server_OutputFileLocation.
    /// </summary>
    public class FileCreateService : ServiceBase
    {
        private Timer _fileTimer;

        public FileCreateService()
        {
            ServiceName = "ELRITOR_FileCreate";
        }

        protected override void OnStart(string[] args)
        {
            try
            {
                _fileTimer = new Timer(Conversions.ToDouble(Helpers.ReadSetting("File_Frequency_SendFileEveryXMinutes")) * 60000);
                _fileTimer.Elapsed += _fileTimer_Elapsed;
                _fileTimer.Start();
            }
            catch (Exception ex)
            {
                EventLog.WriteEntry("ELRITORLog", "There was an exception while starting the file timer." + "\r\n" + ex.Message);
                throw;
            }
        }

        protected override void OnStop()
        {
            if (_fileTimer != null)
            {
                _fileTimer.Stop();
            }
        }

        internal void _fileTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            // The file is written even when no order qualifies; it then carries ROCount 0. A
            // database error is logged and passed on by fileExport, and the timer drops it, so the
            // last file stays.
            fileExport _fileExport = new fileExport();
            _fileExport._connectQuery();
            _fileExport._createXMLFile();
        }

        public static void Main()
        {
            ServiceBase.Run(new FileCreateService());
        }
    }
}
