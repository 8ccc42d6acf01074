// Stand-in for the workspace server behind the import library: a workspace store on this machine.
// The job's URL is a file: URL naming the store's folder; a workspace is the sub-folder named by its
// id, holding fields.json (its fields: Id, Name, Type, Length) and documents/<identifier>.json (one
// document each: field values, folder, native and image pages), with the copied files in natives/
// and images/.
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Newtonsoft.Json;

namespace kCura.Relativity.DataReaderClient
{
    internal class WorkspaceField
    {
        public int Id { get; set; }
        public string Name { get; set; }
        /// <summary>Identifier, Text, WholeNumber, Decimal, Date or YesNo.</summary>
        public string Type { get; set; }
        /// <summary>Longest value a text field takes; 0 for no limit.</summary>
        public int Length { get; set; }
    }

    internal class Page
    {
        public string Bates { get; set; }
        public string File { get; set; }
    }

    internal class Document
    {
        [JsonIgnore]
        public string FileName { get; set; }
        public Dictionary<string, string> Fields { get; set; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        public int FolderArtifactId { get; set; }
        public string FolderPath { get; set; }
        public string Native { get; set; }
        public List<Page> Images { get; set; } = new List<Page>();
    }

    internal class Workspace
    {
        /// <summary>The field whose value a job may give as a path of a text file.</summary>
        public const string ExtractedTextField = "Extracted Text";

        private static readonly ConcurrentDictionary<string, object> locks = new ConcurrentDictionary<string, object>();

        private readonly string folder;
        private readonly List<WorkspaceField> fields;

        /// <summary>Jobs of one workspace take turns on its documents.</summary>
        public object Lock => locks.GetOrAdd(folder, _ => new object());

        private Workspace(string folder, List<WorkspaceField> fields)
        {
            this.folder = folder;
            this.fields = fields;
        }

        /// <summary>Signs in and opens the workspace; any failure is fatal to the job.</summary>
        public static Workspace Open(string url, string userName, string password, int workspaceId)
        {
            if (string.IsNullOrEmpty(userName) || string.IsNullOrEmpty(password))
            {
                throw new UnauthorizedAccessException("Login failed: the user name and the password (or bearer token) must not be empty");
            }
            if (!Uri.TryCreate(url, UriKind.Absolute, out Uri uri) || !uri.IsFile)
            {
                throw new ArgumentException("The URL " + url + " names no workspace store; give a file: URL of the store's folder");
            }
            string folder = Path.Combine(uri.LocalPath, workspaceId.ToString(CultureInfo.InvariantCulture));
            string fieldsFile = Path.Combine(folder, "fields.json");
            if (!File.Exists(fieldsFile))
            {
                throw new InvalidOperationException("Workspace " + workspaceId + " does not exist (no " + fieldsFile + ")");
            }
            return new Workspace(folder, JsonConvert.DeserializeObject<List<WorkspaceField>>(File.ReadAllText(fieldsFile)));
        }

        public WorkspaceField FieldByName(string name) =>
            fields.FirstOrDefault(f => string.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase));

        public WorkspaceField FieldById(int id) =>
            fields.FirstOrDefault(f => f.Id == id) ?? throw new InvalidOperationException("The workspace has no field with id " + id);

        public WorkspaceField IdentifierField =>
            fields.FirstOrDefault(f => "Identifier".Equals(f.Type, StringComparison.OrdinalIgnoreCase)) ?? throw new InvalidOperationException("The workspace has no Identifier field");

        /// <summary>Why the value can't go into the field (named as the source column), or null.</summary>
        public static string Check(WorkspaceField field, string column, string value, int line)
        {
            if (value.Length == 0)
            {
                return null;
            }
            string wanted = null;
            switch ((field.Type ?? "").ToLowerInvariant())
            {
                case "wholenumber":
                    if (!int.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, out _)) wanted = "whole number";
                    break;
                case "decimal":
                    if (!decimal.TryParse(value, NumberStyles.Number, CultureInfo.InvariantCulture, out _)) wanted = "decimal number";
                    break;
                case "date":
                    if (!DateTime.TryParse(value, CultureInfo.InvariantCulture, DateTimeStyles.None, out _)) wanted = "date";
                    break;
                case "yesno":
                    if (!new[] { "yes", "no", "true", "false", "1", "0" }.Contains(value.ToLowerInvariant())) wanted = "yes/no value";
                    break;
                default:
                    if (field.Length > 0 && value.Length > field.Length)
                    {
                        return "The maximum length of the \"" + column + "\" field is currently set to " + field.Length + " character(s); the value has " + value.Length + ".";
                    }
                    break;
            }
            return wanted == null ? null : "Error in row " + line + ", field \"" + column + "\". The value \"" + value + "\" is not a valid " + wanted + ".";
        }

        /// <summary>The document whose key field holds the value, or null.</summary>
        public Document Find(WorkspaceField keyField, string value)
        {
            if (keyField == IdentifierField)
            {
                return Load(FileNameOf(value));
            }
            string documents = Path.Combine(folder, "documents");
            if (!Directory.Exists(documents))
            {
                return null;
            }
            return Directory.GetFiles(documents, "*.json")
                .Select(f => Load(Path.GetFileNameWithoutExtension(f)))
                .FirstOrDefault(d => d.Fields.TryGetValue(keyField.Name, out string v) && v == value);
        }

        /// <summary>A new document named by its identifier field's value.</summary>
        public Document Create(string identifier)
        {
            var document = new Document { FileName = FileNameOf(identifier) };
            document.Fields[IdentifierField.Name] = identifier;
            return document;
        }

        public void Save(Document document)
        {
            string documents = Path.Combine(folder, "documents");
            Directory.CreateDirectory(documents);
            File.WriteAllText(Path.Combine(documents, document.FileName + ".json"), JsonConvert.SerializeObject(document, Formatting.Indented));
        }

        /// <summary>Copies a file into the workspace (kind/document/name) and gives its path there.</summary>
        public string CopyIn(string source, string kind, Document document, string name)
        {
            string relative = kind + "/" + document.FileName + "/" + name;
            string target = Path.Combine(folder, relative);
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            File.Copy(source, target, true);
            return relative;
        }

        private Document Load(string fileName)
        {
            string path = Path.Combine(folder, "documents", fileName + ".json");
            if (!File.Exists(path))
            {
                return null;
            }
            Document document = JsonConvert.DeserializeObject<Document>(File.ReadAllText(path));
            document.Fields = new Dictionary<string, string>(document.Fields, StringComparer.OrdinalIgnoreCase);
            document.FileName = fileName;
            return document;
        }

        private static string FileNameOf(string identifier)
        {
            foreach (char c in Path.GetInvalidFileNameChars().Concat(new[] { '\\', '/' }))
            {
                identifier = identifier.Replace(c, '_');
            }
            return identifier;
        }
    }
}
