/*
 * Appends timestamped lines to the error log file at CollectAuditingData.ErrorLogPath, giving the
 * file a header block when it is first created. WriteToLog checks whether the file exists and, if
 * not, calls InitializeErrorLog to create it and write the header. It then opens the file for
 * append, writes a single line and closes it again on every call. Errors while logging are caught
 * inside WriteToLog and not reported further.
 */
using System;
using System.IO;

namespace EventLogCollector
{
    //-------------------------------------------------------------------------------------
    // Class to handle WriteLog to file
    //-------------------------------------------------------------------------------------
    public class WriteLog : IWriteLog
    {
        //-------------------------------------------------------------------------------------
        // Local Variables
        //-------------------------------------------------------------------------------------
        public StreamWriter LogWritter = null;
        /// <summary>
        /// logWriter is used only by InitializeErrorLog and LogWritter only by WriteToLog; both are
        /// public fields on the instance.
        /// </summary>
        public StreamWriter logWriter = null;
        public string hiddenAppDataPath = string.Empty;
        private string myAppDataPath = string.Empty;
        private string myFilePath = string.Empty;
        private string strVersion = "1.0";
        private const string strProgramName = "Active Directory Change Tracker (ADChangeTracker) v2.6";
        private const string strCopyright = @"Copyright © 2011-2018 Pelvera Software Systems Private Limited. All rights reserved.";

        //-------------------------------------------------------------------------------------
        // Function WriteToLog
        //-------------------------------------------------------------------------------------
        public void WriteToLog(string strModuleName, string strFunctionName, string strErrorMessage, int ErrorNumber = 0, string ErrLogFileName = "")
        {
            // Because the file is reopened and closed on each call, no handle stays open between
            // calls; even an exception rethrown from InitializeErrorLog ends in the catch below.
            try //to write to the exception log
            {
                bool ret = false;
                if (!File.Exists(CollectAuditingData.ErrorLogPath))
                {
                    //Create the Log file
                    ret = InitializeErrorLog(CollectAuditingData.ErrorLogPath);
                }

                // File.AppendText opens the file for appending and creates it if it is still
                // missing.
                LogWritter = File.AppendText(CollectAuditingData.ErrorLogPath);
                // Both branches write the same format, so ErrorNumber does not change the output.
                // For the query message from ProcessEventLogQuery the line is the timestamp, three
                // spaces, EventLogCollector-ProcessEventLogQuery-EventLogQuery: , a tab, then the
                // message.
                if (ErrorNumber == 0)
                {
                    LogWritter.WriteLine(DateTime.Now.ToString() + new string(' ', 3) + strModuleName + "-" + strFunctionName + '\t' + strErrorMessage);
                }
                else
                {
                    LogWritter.WriteLine(DateTime.Now.ToString() + new string(' ', 3) + strModuleName + "-" + strFunctionName + '\t' + strErrorMessage);
                }
            }
            catch (Exception EOuter) //catch the exception
            {
                // No error logging here, since this is the error logging function itself.
            }
            finally //finally block used to close the file.
            {
                // Runs even when WriteLine throws, so the file handle is released.
                if (LogWritter != null)
                    LogWritter.Close();
            }
        }

        //-------------------------------------------------------------------------------------
        // Function InitializeErrorLog :- This function will open and initialize the Error Log
        // Parameters: ErrLogFileName - path of the Error Log
        // Returns : bool type value. true if Success. false if Failure.
        //-------------------------------------------------------------------------------------
        public bool InitializeErrorLog(string ErrLogFileName)
        {
            string strErrLogPath = string.Empty;
            string num = string.Empty;
            bool ret = false;
            try
            {
                using (logWriter = new StreamWriter(ErrLogFileName))
                {
                    logWriter.WriteLine(new string(' ', 24) + strProgramName);
                    logWriter.WriteLine(@"-----------------------------------------------------------------------------------------------------------");
                    logWriter.WriteLine(strCopyright);
                    logWriter.WriteLine(@"-----------------------------------------------------------------------------------------------------------");
                    logWriter.WriteLine("System Information:");
                    logWriter.WriteLine("Server Name: " + Environment.MachineName);
                    logWriter.WriteLine("OS & Service Pack: " + Environment.OSVersion.ToString());
                    logWriter.WriteLine(@"-----------------------------------------------------------------------------------------------------------");
                    // Returns true once the header is written; errors are rethrown rather than
                    // returned as false.
                    ret = true;
                    return ret;
                }
            }
            catch (Exception e)
            {
                throw; //rethrow the exception
            }
            finally //closes the file which is openened in this fucntion
            {
                if (logWriter != null) logWriter.Close();
            }
        }
        //----------------------END------------------------
    }
}
