// Stand-in for what the import library's two import jobs share (kCura.Relativity.DataReaderClient):
// the settings both take, the events, and Execute, which opens the workspace (see Workspace.cs), runs
// the job and reports a failure of the whole job as OnFatalException.
using System;
using System.Collections;

namespace kCura.Relativity.DataReaderClient
{
    public class ImportSettingsBase
    {
        public int CaseArtifactId { get; set; }
        public int DestinationFolderArtifactID { get; set; }
        public bool ExtractedTextFieldContainsFilePath { get; set; }
        public int MaximumErrorCount { get; set; } = int.MaxValue;
        public NativeFileCopyModeEnum NativeFileCopyMode { get; set; }
        public OverwriteModeEnum OverwriteMode { get; set; }
        /// <summary>The field documents are found by, when above 0.</summary>
        public int IdentityFieldId { get; set; }
        public string RelativityUsername { get; set; }
        public string RelativityPassword { get; set; }
        public bool SendEmailOnLoadCompletion { get; set; }
        public string WebServiceURL { get; set; }
    }

    public abstract class ImportJobBase<TSettings> : IImportNotifier where TSettings : ImportSettingsBase, new()
    {
        public delegate void OnMessageEventHandler(Status status);
        public delegate void OnErrorEventHandler(IDictionary row);

        public event OnMessageEventHandler OnMessage;
        public event OnErrorEventHandler OnError;
        public event IImportNotifier.OnFatalExceptionEventHandler OnFatalException;

        public TSettings Settings { get; } = new TSettings();

        protected readonly JobReport report = new JobReport();

        public void Execute()
        {
            try
            {
                // This stub opens a workspace folder on this machine. It checks only that the user
                // name and password are not empty, unlike the library, which signs in to the
                // Relativity web service named by WebServiceURL and imports there.
                Run(Workspace.Open(Settings.WebServiceURL, Settings.RelativityUsername, Settings.RelativityPassword, Settings.CaseArtifactId));
            }
            catch (Exception e)
            {
                report.FatalException = e;
                OnFatalException?.Invoke(report);
            }
        }

        internal abstract void Run(Workspace workspace);

        protected void Message(string message)
        {
            OnMessage?.Invoke(new Status(message));
        }

        protected void Error(int line, string identifier, string message)
        {
            report.ErrorRows.Add(new JobReport.RowError { LineNumber = line, Identifier = identifier, Message = message });
            if (report.ErrorRows.Count > Settings.MaximumErrorCount)
            {
                throw new InvalidOperationException("The job stopped after more than " + Settings.MaximumErrorCount + " errors");
            }
            OnError?.Invoke(new Hashtable { { "Line Number", line }, { "Message", message }, { "Identifier", identifier } });
        }
    }
}
