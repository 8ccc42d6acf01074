// Stand-in for the import library's document import job (kCura.Relativity.DataReaderClient
// .ImportBulkArtifactJob): Execute reads every row of the source data and creates or updates the
// document in the workspace store (see Workspace.cs), copying natives and reading extracted text
// files; each rejected row raises OnError, a failure of the whole job raises OnFatalException.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;

namespace kCura.Relativity.DataReaderClient
{
    public class ImportSettings : ImportSettingsBase
    {
        public int ArtifactTypeId { get; set; }
        public Encoding ExtractedTextEncoding { get; set; } = Encoding.UTF8;
        /// <summary>The field documents are found by, when IdentityFieldId is not set.</summary>
        public string SelectedIdentifierFieldName { get; set; }
        public string FolderPathSourceFieldName { get; set; }
        public string NativeFilePathSourceFieldName { get; set; }
    }

    public class ImportDataSource
    {
        public IDataReader SourceData { get; set; }
    }

    public class ImportBulkArtifactJob : ImportJobBase<ImportSettings>
    {
        public ImportDataSource SourceData { get; } = new ImportDataSource();

        /// <summary>
        /// This stub writes each accepted row into the workspace folder on this machine, one JSON
        /// file per document, rather than loading it into a Relativity server as the library does.
        /// </summary>
        internal override void Run(Workspace workspace)
        {
            IDataReader reader = SourceData.SourceData;
            WorkspaceField keyField = Settings.IdentityFieldId > 0 ? workspace.FieldById(Settings.IdentityFieldId)
                : string.IsNullOrEmpty(Settings.SelectedIdentifierFieldName) ? workspace.IdentifierField
                : workspace.FieldByName(Settings.SelectedIdentifierFieldName) ?? throw new InvalidOperationException("The workspace has no field " + Settings.SelectedIdentifierFieldName);
            string nativeColumn = Settings.NativeFileCopyMode == NativeFileCopyModeEnum.DoNotImportNativeFiles ? null : Settings.NativeFilePathSourceFieldName;

            // what each source column fills: a field, the native, the folder path, or nothing
            var columns = new string[reader.FieldCount];
            var columnFields = new WorkspaceField[reader.FieldCount];
            int keyColumn = -1;
            for (int i = 0; i < columns.Length; i++)
            {
                columns[i] = reader.GetName(i);
                if (string.Equals(columns[i], nativeColumn, StringComparison.OrdinalIgnoreCase) || string.Equals(columns[i], Settings.FolderPathSourceFieldName, StringComparison.OrdinalIgnoreCase))
                {
                    continue;
                }
                columnFields[i] = workspace.FieldByName(columns[i]);
                if (columnFields[i] == null)
                {
                    Message("The column " + columns[i] + " is no field of workspace " + Settings.CaseArtifactId + "; its values are not loaded");
                }
                else if (columnFields[i] == keyField)
                {
                    keyColumn = i;
                }
            }
            if (keyColumn < 0)
            {
                throw new InvalidOperationException("The source data has no column for the identity field " + keyField.Name);
            }

            int line = 0;
            int loaded = 0;
            while (reader.Read())
            {
                line++;
                var values = new string[columns.Length];
                for (int i = 0; i < values.Length; i++)
                {
                    values[i] = reader.IsDBNull(i) ? "" : Convert.ToString(reader.GetValue(i));
                }
                string identifier = values[keyColumn];
                var messages = new List<string>();
                string native = null;
                string folderPath = null;
                for (int i = 0; i < values.Length; i++)
                {
                    if (string.Equals(columns[i], nativeColumn, StringComparison.OrdinalIgnoreCase))
                    {
                        native = values[i];
                        if (native.Length > 0 && !File.Exists(native))
                        {
                            messages.Add("One of the files specified for this document does not exist: " + native);
                        }
                    }
                    else if (string.Equals(columns[i], Settings.FolderPathSourceFieldName, StringComparison.OrdinalIgnoreCase))
                    {
                        folderPath = values[i];
                    }
                    else if (columnFields[i] != null)
                    {
                        if (Settings.ExtractedTextFieldContainsFilePath && Workspace.ExtractedTextField.Equals(columnFields[i].Name, StringComparison.OrdinalIgnoreCase) && values[i].Length > 0)
                        {
                            if (!File.Exists(values[i]))
                            {
                                messages.Add("The extracted text file specified does not exist: " + values[i]);
                                continue;
                            }
                            values[i] = File.ReadAllText(values[i], Settings.ExtractedTextEncoding);
                        }
                        string message = Workspace.Check(columnFields[i], columns[i], values[i], line);
                        if (message != null)
                        {
                            messages.Add(message);
                        }
                    }
                }
                if (identifier.Length == 0)
                {
                    messages.Add("The identity field " + keyField.Name + " has no value");
                }

                lock (workspace.Lock)
                {
                    Document document = identifier.Length == 0 ? null : workspace.Find(keyField, identifier);
                    if (document != null && Settings.OverwriteMode == OverwriteModeEnum.Append)
                    {
                        messages.Add("An item with identifier " + identifier + " already exists in the workspace");
                    }
                    else if (document == null && Settings.OverwriteMode == OverwriteModeEnum.Overlay)
                    {
                        messages.Add("No document with identifier " + identifier + " exists in the workspace to overlay");
                    }
                    else if (document == null && keyField != workspace.IdentifierField)
                    {
                        messages.Add("A new document needs its identifier, but the rows are keyed by " + keyField.Name);
                    }
                    if (messages.Count == 0)
                    {
                        if (document == null)
                        {
                            document = workspace.Create(identifier);
                            document.FolderArtifactId = Settings.DestinationFolderArtifactID;
                            document.FolderPath = folderPath;
                        }
                        for (int i = 0; i < values.Length; i++)
                        {
                            if (columnFields[i] != null)
                            {
                                document.Fields[columnFields[i].Name] = values[i];
                            }
                        }
                        if (!string.IsNullOrEmpty(native))
                        {
                            document.Native = workspace.CopyIn(native, "natives", document, Path.GetFileName(native));
                        }
                        workspace.Save(document);
                        loaded++;
                    }
                }
                foreach (string message in messages)
                {
                    Error(line, identifier, message);
                }
                Message("Processed row " + line + " (" + identifier + ")");
            }
            Message("Imported " + loaded + " of " + line + " row(s); " + report.ErrorRows.Count + " error(s)");
        }
    }
}
