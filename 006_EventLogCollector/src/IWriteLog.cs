/*
 * Declares error logging that initializes a log file by name and writes entries tagged with
 * module, function, message and number.
 */
using System;

namespace EventLogCollector
{
    public interface IWriteLog
    {
        void WriteToLog(string strModuleName, string strFunctionName, string strErrorMessage, int ErrorNumber = 0, string ErrLogFileName = "");
        Boolean InitializeErrorLog(string ErrLogFileName);
    }
}
