// Stand-in for the import library's progress and report types (kCura.Relativity.DataReaderClient):
// Status (OnMessage), JobReport (OnFatalException) and IImportNotifier.
using System;
using System.Collections.Generic;

namespace kCura.Relativity.DataReaderClient
{
    public class Status
    {
        public Status(string message)
        {
            Message = message;
        }

        public string Message { get; }
    }

    public class JobReport
    {
        public Exception FatalException { get; internal set; }
        public List<RowError> ErrorRows { get; } = new List<RowError>();

        public class RowError
        {
            public int LineNumber { get; internal set; }
            public string Identifier { get; internal set; }
            public string Message { get; internal set; }

            public override string ToString() => "line " + LineNumber + ", " + Identifier + ": " + Message;
        }
    }

    public interface IImportNotifier
    {
        delegate void OnFatalExceptionEventHandler(JobReport jobReport);

        event OnFatalExceptionEventHandler OnFatalException;
    }
}
