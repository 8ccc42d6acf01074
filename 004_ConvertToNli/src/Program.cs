/*
 * Converts a comma-delimited load file into an EDRM export built from EDRMRoot, EDRMFolder and
 * EDRMDocument objects. The constructor checks for four arguments, parseArguments stores them in
 * fields, and convertCsv then reads the header row followed by one document per data row. Each
 * document gets one property per column and its native file, or an empty stream if that file can't
 * be used. It is then either attached to the first document already seen with the same Family_ID
 * or placed in a folder tree built from its compound path. The two dictionaries carry family
 * parents and created folders from one row to the next, and progress and warnings go to standard
 * output as comma-separated lines.
 */
using System;
using System.IO;
using ZetaLongPaths;
using Fentaza.EDRMExporter;
using System.Collections.Generic;

namespace ConvertToNli
{
    class Program
    {
        /// <summary>
        /// Only one action exists; parseArguments matches the first argument to it ignoring case.
        /// </summary>
        enum Action {
            PurviewCsvToNli
        }

        /// <summary>
        /// These four fields are set by parseArguments and read only by convertCsv, so
        /// parseArguments must run first.
        /// </summary>
        Action action;
        string sourceCsv;
        string destinationFolder;
        string exportName;

        void WriteUsage()
        {
            Console.WriteLine("usage: ConvertToNli PurviewCsvToNli <sourceCsv> <destinationFolder> <exportName>");
            Console.WriteLine("example:");
            Console.WriteLine("ConvertToNli PurviewCsvToNli C:\\data\\source\\loadfile.csv C:\\data\\destination loadfile");
            Console.WriteLine();
        }

        /// <summary>
        /// The constructor guarantees at least four arguments before this runs. An unrecognised
        /// action name makes Enum.Parse throw, and nothing catches it.
        /// </summary>
        void parseArguments(string[] args)
        {
            action = (Action)Enum.Parse(typeof(Action), args[0], true);
            
            sourceCsv = args[1];
            destinationFolder = args[2];
            exportName = args[3];

            Console.WriteLine($"action: {action}");
            Console.WriteLine($"sourceCsv: {sourceCsv}");
            Console.WriteLine($"destinationFolder: {destinationFolder}");
            Console.WriteLine($"exportName: {exportName}");
        }

        /// <summary>
        /// Family_ID mapped to the first document seen with that ID. Later rows of the same family
        /// are attached to that document instead of being placed in a folder.
        /// </summary>
        Dictionary<string, EDRMDocument> topLevelDocumentsById = new Dictionary<string, EDRMDocument>();

        /// <summary>
        /// Slash-joined path below the Documents folder mapped to its folder, e.g. "A/B" gives
        /// folder B inside A. createFolderStructure fills it and convertCsv searches it, so later
        /// rows reuse existing folders.
        /// </summary>
        Dictionary<string, EDRMFolder> foldersByPath = new Dictionary<string, EDRMFolder>();

        /// <summary>
        /// All work happens in the constructor. With fewer than four arguments it prints usage and
        /// returns without converting anything.
        /// </summary>
        public Program(string[] args)
        {
            if (args == null || args.Length < 4)
            {
                WriteUsage();
                return;
            }
            parseArguments(args);
            convertCsv();
        }

        static void Main(string[] args)
        {
            new Program(args);
        }

        void convertCsv()
        {
            string currentDirectory = Directory.GetCurrentDirectory();
            EDRMRoot root = new EDRMRoot(destinationFolder, exportName, "Fentaza Automate Exporter", "1.0.0.0", EDRMVersion.EDRM_V1_05, 0, false, false);
            System.Console.Out.WriteLine("ExportPath," + root.exportFullPath);
            // Every folder and top-level document ends up somewhere under this Documents folder.
            EDRMFolder allExportsFolder = new EDRMFolder() { Name = "Documents" };
            root.AddFolder(allExportsFolder);

            string[] fieldNames = null;

            int index = 0;
            // Natives may only come from inside nativeRootPath. For C:\data\source\loadfile.csv,
            // csvDirectory is C:\data\source and nativeRootPath is C:\data, or the CSV's own
            // folder when it has no parent.
            ZlpDirectoryInfo csvDirectory = new ZlpFileInfo(sourceCsv).Directory;
            ZlpDirectoryInfo csvParentDirectory = csvDirectory.Parent;
            string nativeRootPath = (csvParentDirectory ?? csvDirectory).GetFullPath();
            using (Microsoft.VisualBasic.FileIO.TextFieldParser parser = new Microsoft.VisualBasic.FileIO.TextFieldParser(sourceCsv))
            {
                parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited;
                parser.SetDelimiters(",");
                while (!parser.EndOfData)
                {
                    bool hadWarning = false;
                    // Row 0 is the header, and its names key every later row.
                    if (index == 0)
                    {
                        fieldNames = parser.ReadFields();
                    }
                    else
                    {
                        string[] fields = parser.ReadFields();

                        Dictionary<string, string> propertiesByName = new Dictionary<string, string>();
                        // A row shorter than the header throws here, outside the try below, which
                        // ends the run. Extra fields are ignored, and a repeated header name makes
                        // Add throw.
                        for (int i = 0; i < fieldNames.Length; i++)
                        {
                            string fieldName = fieldNames[i];
                            string fieldValue = fields[i];

                            propertiesByName.Add(fieldName, fieldValue);
                        }

                        // A missing column makes these lookups throw. Title is checked last, so it
                        // wins over subject, which wins over Native_file_name. For example, title
                        // "" and subject "Hi" gives "Hi".
                        string fileName = propertiesByName["Native_file_name"];
                        string title = propertiesByName["Doc_title"];
                        string emailSubject = propertiesByName["Email_subject"];
                        if (emailSubject.Length > 0)
                        {
                            fileName = emailSubject;
                        }
                        if (title.Length > 0)
                        {
                            fileName = title;
                        }

                        string compoundPath = propertiesByName["Compound_path"];
                        
                        compoundPath = patchCompoundPath(compoundPath);

                        EDRMDocument document = new EDRMDocument()
                        {
                            DocID = propertiesByName["File_ID"],
                            FileName = fileName
                        };

                        // The check for "date" is case-sensitive, so "Sent_date" becomes a
                        // date-time property while "Date_sent" stays a string.
                        foreach (string fieldName in propertiesByName.Keys)
                        {
                            EDRMPropertyType edrmFieldType = EDRMPropertyType.stString;
                            if (fieldName.Contains("date"))
                            {
                                edrmFieldType = EDRMPropertyType.stDateTime;
                            }
                            document.Properties.Add(new EDRMProperty()
                            {
                                Name = fieldName,
                                Value = propertiesByName[fieldName],
                                EDRMFieldType = edrmFieldType
                            });
                        }


                        string relativePath = propertiesByName["Export_native_path"];
                        try
                        {
                            Stream documentStream = null;
                            // The relative path is tried against the CSV's folder first, then
                            // against its parent.
                            ZlpFileInfo nativeFile = new ZlpFileInfo(csvDirectory.GetFullPath() + "\\" + relativePath);
                            if (!nativeFile.Exists)
                            {
                                nativeFile = new ZlpFileInfo(csvParentDirectory.GetFullPath() + "\\" + relativePath);
                            }

                            // A file that exists but resolves outside nativeRootPath, for instance
                            // through "..", is handled as missing.
                            bool nativeFound = nativeFile.Exists && isInsideFolder(nativeFile.FullName, nativeRootPath);
                            if (!nativeFound)
                            {
                                // Error file doesn't exist so put in empty text file
                                documentStream = new MemoryStream();
                                StreamWriter writer = new StreamWriter(documentStream);
                                writer.Write("");
                                writer.Flush();
                                documentStream.Position = 0;
                                
                                // A row with an empty Export_native_path silently gets an empty
                                // native. A warning is raised only when a non-empty path failed.
                                if (relativePath.Length > 0)
                                {
                                    document.Properties.Add(new EDRMProperty() { Name = "Packaging Error", Value = "Missing native file"});
                                    hadWarning = true;
                                    System.Console.Out.WriteLine("DetailedWarning," + index + ",Missing native file " + relativePath);
                                }
                            }
                            else
                            {
                                documentStream = nativeFile.OpenRead();
                            }
                            // A family member skips folder placement entirely and becomes a child
                            // of the family's first document.
                            if (topLevelDocumentsById.ContainsKey(propertiesByName["Family_ID"]))
                            {
                                topLevelDocumentsById[propertiesByName["Family_ID"]].AddDocument(document, documentStream);
                            }
                            else
                            {
                                EDRMFolder folder = null;
                                string[] folderNames = compoundPath.Split('/');
                                // The last segment of the compound path is treated as the item
                                // itself, not a folder. The loop tries prefixes from longest to
                                // shortest and stops at the deepest cached one. For "A/B/C/doc",
                                // i=3 tests "A/B/C". If only "A" is cached, i=1 matches it and B
                                // and C are created under it.
                                for (int i = folderNames.Length - 1; i >= 1; i--)
                                {
                                    string parentPath = "";
                                    for (int j = 0; j < i; j++)
                                    {
                                        if (parentPath.Length > 0)
                                        {
                                            parentPath += "/";
                                        }
                                        parentPath += folderNames[j];
                                    }

                                    if (foldersByPath.ContainsKey(parentPath))
                                    {
                                        EDRMFolder parentFolder = foldersByPath[parentPath];
                                        // This holds segments i through length-2. Because every
                                        // longer prefix was just found uncached,
                                        // createFolderStructure won't hit a duplicate key.
                                        string[] remainingFolderNames = new string[folderNames.Length - i - 1];
                                        for (int j = 0; j < folderNames.Length - i - 1; j++)
                                        {
                                            remainingFolderNames[j] = folderNames[j + i];
                                        }

                                        if (remainingFolderNames.Length == 0)
                                        {
                                            // Document goes in the parent folder
                                            folder = parentFolder;
                                            break;
                                        }
                                        else
                                        {
                                            // Create new folders for remaining folder names
                                            folder = createFolderStructure(parentPath, parentFolder, remainingFolderNames);
                                            break;
                                        }
                                    }
                                }

                                // With no cached prefix at all, the whole containing chain is
                                // created under Documents, starting the cache keys at the first
                                // segment.
                                if (folder == null)
                                {
                                    // Create new folders from all folder names
                                    string currentPath = "";
                                    for (int i = 0; i < folderNames.Length - 1; i++)
                                    {
                                        if (currentPath.Length > 0)
                                        {
                                            currentPath += "/";
                                        }
                                        currentPath += folderNames[i];
                                    }

                                    string[] containingFolderNames = new string[folderNames.Length - 1];
                                    for (int i = 0; i < folderNames.Length - 1; i++)
                                    {
                                        containingFolderNames[i] = folderNames[i];
                                    }
                                    folder = createFolderStructure("", allExportsFolder, containingFolderNames);
                                }

                                // A compound path without "/" leaves containingFolderNames empty,
                                // createFolderStructure returns null, and the document lands
                                // directly in Documents.
                                if (folder == null)
                                {
                                    // Just put it in the root
                                    folder = allExportsFolder;
                                }

                                folder.AddDocument(document, documentStream, null);
                                // The ContainsKey test above ensures this Add never sees an
                                // existing Family_ID.
                                topLevelDocumentsById.Add(propertiesByName["Family_ID"], document);
                            }

                            documentStream.Close();
                        }
                        catch (Exception ex)
                        {
                            // Any failure while resolving, opening or placing the native ends up
                            // here. The document is marked with both error properties and given
                            // empty content. It goes under its family parent if one exists,
                            // otherwise into Documents, ignoring its compound path.
                            MemoryStream documentStream = new MemoryStream();
                            StreamWriter writer = new StreamWriter(documentStream);
                            writer.Write("");
                            writer.Flush();
                            documentStream.Position = 0;
                            document.Properties.Add(new EDRMProperty() { Name = "Packaging Error", Value = "Error processing file" });
                            document.Properties.Add(new EDRMProperty() { Name = "Packaging Details", Value = ex.ToString() });
                            hadWarning = true;
                            System.Console.Out.WriteLine("DetailedWarning," + index + "," + ex.ToString());

                            if (topLevelDocumentsById.ContainsKey(propertiesByName["Family_ID"]))
                            {
                                topLevelDocumentsById[propertiesByName["Family_ID"]].AddDocument(document, documentStream);
                            }
                            else
                            {
                                allExportsFolder.AddDocument(document, documentStream, null);
                                topLevelDocumentsById.Add(propertiesByName["Family_ID"], document);
                            }
                        }
                    }

                    // index counts physical rows including the header, so the first data row
                    // reports Progress,1. Warning is written at most once per row.
                    if (hadWarning)
                    {
                        System.Console.Out.WriteLine("Warning," + index);
                    }
                    if (index > 0)
                    {
                        System.Console.WriteLine("Progress," + index);
                    }
                    index++;
                }
            }

            // Called once, after the last row has been read.
            root.Close();
        }

        /// <summary>
        /// Always creates new folders, each nested in the previous one, and registers each under
        /// currentPath extended segment by segment. For "A" and [B, C], it registers "A/B" and then
        /// "A/B/C" and returns C. An empty array returns null, and an already-registered path makes
        /// Add throw.
        /// </summary>
        EDRMFolder createFolderStructure(string currentPath, EDRMFolder rootFolder, string[] folderNames)
        {
            EDRMFolder finalFolder = null;
            EDRMFolder startFolder = rootFolder;

            string path = currentPath;
            foreach (string folderName in folderNames)
            {
                EDRMFolder newFolder = new EDRMFolder() { Name = folderName };
                startFolder.AddFolder(newFolder);
                startFolder = newFolder;
                if (path.Length > 0)
                {
                    path += "/";
                }
                path += folderName;

                foldersByPath.Add(path, newFolder);

                finalFolder = newFolder;
            }

            return finalFolder;
        }

        /// <summary>
        /// The trailing separator stops "C:\data2\x" from matching folder "C:\data". The comparison
        /// is ordinal and ignores case after both paths are made full.
        /// </summary>
        bool isInsideFolder(string filePath, string folderPath)
        {
            string fullFilePath = ZlpPathHelper.GetFullPath(filePath);
            string fullFolderPath = ZlpPathHelper.GetFullPath(folderPath).TrimEnd('\\', '/') + Path.DirectorySeparatorChar;
            return fullFilePath.StartsWith(fullFolderPath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Teams paths lose their semicolons, and when there are more than five segments the last
        /// one is dropped. For example, "M365 Services/Teams/x/y/z/w" becomes "M365
        /// Services/Teams/x/y/z".
        /// </summary>
        string patchCompoundPath(string path)
        {
            string newPath = path;
            if (path.StartsWith("M365 Services/Teams"))
            {
                newPath = path.Replace(";", "");

                string[] bits = newPath.Split('/');
                if (bits.Length > 5)
                {
                    newPath = "";
                    for (int i = 0; i < bits.Length - 1; i++)
                    {
                        if (newPath.Length > 0)
                        {
                            newPath += "/";
                        }
                        newPath += bits[i];
                    }
                }


            }
            if (path.StartsWith("https://"))
            {
                // Windows path characters
                newPath = path.Replace("https://", "https:__");
            }

            return newPath;
        }
    }
}
