// Stand-in for the import library's image import job (kCura.Relativity.DataReaderClient
// .ImageImportBulkArtifactJob): Execute reads one page a row (Bates number, document identifier,
// image file) and adds the page to its document in the workspace store (see Workspace.cs).
using System;
using System.Data;
using System.IO;
using System.Linq;

namespace kCura.Relativity.DataReaderClient
{
    public class ImageImportSettings : ImportSettingsBase
    {
        public string BatesNumberField { get; set; }
        public string DocumentIdentifierField { get; set; }
        public string FileLocationField { get; set; }
        public bool CopyFilesToDocumentRepository { get; set; }
    }

    public class ImageImportDataSource
    {
        public DataTable SourceData { get; set; }
    }

    public class ImageImportBulkArtifactJob : ImportJobBase<ImageImportSettings>
    {
        public ImageImportDataSource SourceData { get; } = new ImageImportDataSource();

        internal override void Run(Workspace workspace)
        {
            WorkspaceField keyField = Settings.IdentityFieldId > 0 ? workspace.FieldById(Settings.IdentityFieldId) : workspace.IdentifierField;
            DataTable table = SourceData.SourceData;
            int line = 0;
            int loaded = 0;
            foreach (DataRow row in table.Rows)
            {
                line++;
                string bates = Convert.ToString(row[Settings.BatesNumberField]);
                string identifier = Convert.ToString(row[Settings.DocumentIdentifierField]);
                string file = Convert.ToString(row[Settings.FileLocationField]);
                string message = null;
                if (file.Length == 0)
                {
                    message = "No image file is given for page " + bates;
                }
                else if (!File.Exists(file))
                {
                    message = "One of the files specified for this document does not exist: " + file;
                }
                lock (workspace.Lock)
                {
                    Document document = workspace.Find(keyField, identifier);
                    if (document == null && message == null)
                    {
                        if (Settings.OverwriteMode == OverwriteModeEnum.Overlay)
                        {
                            message = "No document with identifier " + identifier + " exists in the workspace to overlay";
                        }
                        else if (keyField != workspace.IdentifierField)
                        {
                            message = "A new document needs its identifier, but the rows are keyed by " + keyField.Name;
                        }
                        else
                        {
                            document = workspace.Create(identifier);
                            document.FolderArtifactId = Settings.DestinationFolderArtifactID;
                        }
                    }
                    if (message == null)
                    {
                        // a page is known by its Bates number: loading it again replaces it
                        document.Images.RemoveAll(p => p.Bates == bates);
                        // When CopyFilesToDocumentRepository is false, the page keeps the path it
                        // was given, as a link to where the file already lies. When it is true,
                        // this stub copies the file into the local workspace folder rather than
                        // into a Relativity file repository.
                        string stored = Settings.CopyFilesToDocumentRepository ? workspace.CopyIn(file, "images", document, bates + Path.GetExtension(file)) : file;
                        document.Images.Add(new Page { Bates = bates, File = stored });
                        document.Images = document.Images.OrderBy(p => p.Bates, StringComparer.Ordinal).ToList();
                        workspace.Save(document);
                        loaded++;
                    }
                }
                if (message != null)
                {
                    Error(line, identifier, message);
                }
                Message("Processed page " + bates + " of " + identifier);
            }
            Message("Imported " + loaded + " of " + line + " page(s); " + report.ErrorRows.Count + " error(s)");
        }
    }
}
