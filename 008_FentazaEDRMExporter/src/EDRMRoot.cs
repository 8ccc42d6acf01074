/*
 * Owns the whole export: it creates the output archive when constructed and holds the batches of
 * top-level folders, the set of used DocIDs, the tracked property names used as Concordance
 * columns and the XML field registry. Callers build the tree through AddFolder or getEDRMFolder
 * and add documents to folders, which streams natives into the archive, then call Close once.
 * Close writes the load file for the chosen EDRMVersion, adds SHA-1 and SHA-512 sidecar entries
 * for the XML variants, and disposes the archive. It returns the last Concordance number, which a
 * later export can pass to the constructor to continue numbering.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using log4net;
using ZetaLongPaths;

namespace Fentaza.EDRMExporter
{
    public class EDRMRoot
    {
        private static readonly ILog LOGGER = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Incremented once for each document added through EDRMFolder.AddDocument.
        /// </summary>
        internal int documentCount = 0;
        /// <summary>
        /// Single-character delimiters placed between and around every Concordance cell.
        /// </summary>
        public static string CONCORDANCE_SEPARATOR = "" + (char)20;
        public static string CONCORDANCE_QUOTES = "" + (char)254;

        /// <summary>
        /// Every ID handed out by getUniqueDocID, used to keep DocIDs and zip entry names distinct.
        /// </summary>
        internal HashSet<string> docIDs = new HashSet<string>();

        /// <summary>
        /// Folder cache for getEDRMFolder, keyed by full directory path with trailing slashes
        /// removed.
        /// </summary>
        internal Dictionary<string, EDRMFolder> keyIdToFolder = new Dictionary<string, EDRMFolder>();

        private List<EDRMBatch> Batches = new List<EDRMBatch>();

        /// <summary>
        /// Maps each XML tag to the original property name and data type that first claimed it.
        /// </summary>
        private Dictionary<string, EDRMPropertyDefinition> properties = new Dictionary<string, EDRMPropertyDefinition>();

        internal ZipArchive edrmZip = null;

        /// <summary>
        /// Kept sorted so the header and every document row list the same columns in the same
        /// order.
        /// </summary>
        private SortedSet<string> propertyNames = new SortedSet<string>();

        private string softwareName;
        private string softwareVersion;
        private EDRMVersion edrmVersion;
        internal bool sha1Enabled;
        internal bool sha512Enabled;

        /// <summary>
        /// Records which documents already have a Concordance row and under which generated ID.
        /// </summary>
        internal Dictionary<string, string> edrmDocIdToConcordanceDocId = new Dictionary<string, string>();
        internal long lastConcordanceDocId = 0;

        public string exportFullPath { get; }

        internal ZetaLongPaths.ZlpDirectoryInfo exportDI { get; }
        internal string exportName { get; }

        /// <summary>
        /// The archive file is opened with FileMode.CreateNew, so construction throws if a file
        /// with the final name already exists.
        /// </summary>
        public EDRMRoot(string exportPath, string exportName, string software, string softwareVersion, EDRMVersion edrmVersion, long lastConcordanceDocId = 0, bool sha1Enabled = false, bool sha512Enabled = false)
        {
            this.exportName = exportName;
            this.lastConcordanceDocId = lastConcordanceDocId;
            this.softwareName = software;
            this.softwareVersion = softwareVersion;
            this.edrmVersion = edrmVersion;
            this.sha1Enabled = sha1Enabled;
            this.sha512Enabled = sha512Enabled;

            this.exportDI = new ZlpDirectoryInfo(exportPath);
            if (!exportDI.Exists)
            {
                exportDI.Create();
            }

            // Only the parameter gets the suffix; the exportName property keeps the name as
            // passed, and Close uses it for the separate .dat file. For example "case1" becomes
            // "case1.zip" for Concordance, and "case1.nli" for NLI becomes "case1.nli.nli" and
            // then "case1.nli".
            if (edrmVersion == EDRMVersion.Undefined || edrmVersion == EDRMVersion.NuixLogicalImage_Concordance)
            {
                exportName = exportName + ".nli";
                exportName = exportName.Replace(".nli.nli", ".nli");
            }
            else if (edrmVersion == EDRMVersion.EDRM_XML)
                exportName = exportName + ".edrm.zip";
            else if (edrmVersion == EDRMVersion.Concordance)
                exportName = exportName + ".zip";

            exportFullPath = exportDI.FullName + Path.DirectorySeparatorChar + exportName;
            FileStream edrmZipStream = new FileStream(exportDI.FullName + Path.DirectorySeparatorChar + exportName, FileMode.CreateNew);
            edrmZip = new ZipArchive(edrmZipStream, ZipArchiveMode.Create);            
        }

        /// <summary>
        /// The set ignores duplicates; any exception from Add is swallowed, so a name that cannot
        /// be added just produces no column.
        /// </summary>
        public void TrackPropertyName(string propertyName)
        {
            try
            {
                propertyNames.Add(propertyName);
            }
            catch { }
        }

        /// <summary>
        /// Top-level folders always join the last batch, and the first batch is created on demand;
        /// a root-level folder gets an empty URI so descendant URIs start at its name.
        /// </summary>
        public void AddFolder(EDRMFolder folder)
        {
            folder.edrmRoot = this;
            folder.LocationURI = "";

            if (Batches.Count == 0)
            {
                EDRMBatch newBatch = new EDRMBatch();
                Batches.Add(newBatch);
            }
            Batches[Batches.Count - 1].AddFolder(folder);
        }

        /// <summary>
        /// Empty or null candidates become "DOC"; a free candidate is reserved as is, otherwise
        /// suffixes start at _2, so a second "DOC" becomes "DOC_2" and a third "DOC_3".
        /// </summary>
        internal string getUniqueDocID(string candidateDocId)
        {
            if (candidateDocId == null || candidateDocId == "")
                candidateDocId = "DOC";

            if (!docIDs.Contains(candidateDocId) && candidateDocId.Length > 0)
            {
                docIDs.Add(candidateDocId);
                return candidateDocId;
            }

            int count = 1;
            string newCandidate;
            do
            {
                count = count + 1;
                newCandidate = candidateDocId + "_" + count;
            } while (docIDs.Contains(newCandidate));

            docIDs.Add(newCandidate);

            return newCandidate;
        }

        /// <summary>
        /// Must be called once, after all documents are added: the Concordance output comes first,
        /// then XML with hash sidecars, then metadata, and finally the archive is disposed.
        /// </summary>
        public long Close()
        {
            if (edrmVersion == EDRMVersion.NuixLogicalImage_Concordance)
            {
                // For the NLI format the Concordance load file is written outside the archive as
                // "<exportName>.dat" in the export directory, failing if that file already exists.
                using (TextWriter tw = new StreamWriter(new FileStream(exportDI.FullName + Path.DirectorySeparatorChar + exportName + ".dat", FileMode.CreateNew)))
                {
                    writeToConcordanceStream(tw);
                    tw.Flush();
                }
            }
            else if (edrmVersion == EDRMVersion.Concordance)
            {
                ZipArchiveEntry ze = edrmZip.CreateEntry("loadfile.dat", CompressionLevel.NoCompression);

                SHA1Managed sha1Hash = new SHA1Managed();
                SHA512Managed sha512Hash = new SHA512Managed();
                byte[] sha1;
                byte[] sha512;

                // The writer feeds the SHA-1 stream, which feeds the SHA-512 stream and then the
                // entry; the writer is flushed before FlushFinalBlock so buffered text is hashed.
                using (CryptoStream cs512 = new CryptoStream(ze.Open(), sha512Hash, CryptoStreamMode.Write))
                {
                    using (CryptoStream cs = new CryptoStream(cs512, sha1Hash, CryptoStreamMode.Write))
                    {
                        using (TextWriter tw = new StreamWriter(cs))
                        {
                            writeToConcordanceStream(tw);
                            tw.Flush();
                            cs.FlushFinalBlock();
                            sha1 = sha1Hash.Hash;
                            sha512 = sha512Hash.Hash;
                        }
                    }
                }

            }

            // EDRM_XML gets loadfile.xml; Undefined and NLI get the image_contents.xml entry under
            // the metadata folder.
            if (edrmVersion == EDRMVersion.EDRM_XML || edrmVersion == EDRMVersion.Undefined || edrmVersion == EDRMVersion.NuixLogicalImage_Concordance)
            {
                XmlDocument xmlDoc = createXMLDoc("Export from " + this.softwareName + " version " + this.softwareVersion, "EN");

                ZipArchiveEntry ze;
                if (edrmVersion == EDRMVersion.EDRM_XML)
                    ze = edrmZip.CreateEntry("loadfile.xml", CompressionLevel.NoCompression);
                else
                    ze = edrmZip.CreateEntry("._metadata\\image_contents.xml", CompressionLevel.NoCompression);

                SHA1Managed sha1Hash = new SHA1Managed();
                SHA512Managed sha512Hash = new SHA512Managed();
                byte[] sha1;
                byte[] sha512;

                // Same chain as the Concordance branch: both hashes are taken over exactly the
                // bytes saved into the entry.
                using (CryptoStream cs512 = new CryptoStream(ze.Open(), sha512Hash, CryptoStreamMode.Write))
                {
                    using (CryptoStream cs = new CryptoStream(cs512, sha1Hash, CryptoStreamMode.Write))
                    {
                        xmlDoc.Save(cs);
                        cs.FlushFinalBlock();
                        sha1 = sha1Hash.Hash;
                        sha512 = sha512Hash.Hash;
                    }
                }

                ZipArchiveEntry shaZe;
                if (edrmVersion == EDRMVersion.EDRM_XML || edrmVersion == EDRMVersion.Concordance)
                    shaZe = edrmZip.CreateEntry("loadfile.sha1", CompressionLevel.NoCompression);
                else
                    shaZe = edrmZip.CreateEntry("._metadata\\image_contents.sha1_hash", CompressionLevel.NoCompression);
                // The sidecar holds the raw hash bytes, not a hex string.
                using (BinaryWriter bw = new BinaryWriter(shaZe.Open()))
                {
                    bw.Write(sha1, 0, sha1.Length);
                }

                if(edrmVersion == EDRMVersion.EDRM_XML || edrmVersion == EDRMVersion.Concordance)
                    shaZe = edrmZip.CreateEntry("loadfile.sha512", CompressionLevel.NoCompression);
                else
                    shaZe = edrmZip.CreateEntry("._metadata\\image_contents.sha512_hash", CompressionLevel.NoCompression);
                using (BinaryWriter bw = new BinaryWriter(shaZe.Open()))
                {
                    bw.Write(sha512, 0, sha512.Length);
                }
            }

            // The XML is serialized to memory, reloaded into an XmlDocument and then saved into
            // the entry's underlying stream.
            if (edrmVersion == EDRMVersion.Undefined)
            {
                EDRMMetadata metadata = new EDRMMetadata();
                metadata.properties.Add(new EDRMMetadataProperty() { key = "creation-software-name", value = softwareName });
                metadata.properties.Add(new EDRMMetadataProperty() { key = "creation-software-version", value = softwareVersion });
                metadata.properties.Add(new EDRMMetadataProperty() { key = "creation-datetime", value = Utilities.ToNormalizedDateString(DateTime.Now) });

                using (StreamWriter metaWriter = new StreamWriter(edrmZip.CreateEntry("._metadata\\image_metadata.xml", CompressionLevel.NoCompression).Open()))
                {
                    using (MemoryStream mStream = new MemoryStream())
                    {
                        XmlDocument xdoc = new XmlDocument();
                        XmlSerializer xmlSerializer = new XmlSerializer(typeof(EDRMMetadata));
                        xmlSerializer.Serialize(mStream, metadata);
                        mStream.Position = 0;
                        xdoc.Load(mStream);
                        xdoc.Save(metaWriter.BaseStream);
                        mStream.Flush();
                        mStream.Close();
                    }
                }
            }

            // Disposing the archive writes the zip central directory; until this runs the output
            // file is incomplete.
            edrmZip.Dispose();

            return lastConcordanceDocId;
        }

        /// <summary>
        /// Tags are derived from the name; when a different original name already owns the tag,
        /// numbered variants are tried until one is free or owned by this name, so if names A and B
        /// map to tag T, A keeps T and B gets T_2.
        /// </summary>
        public string AddProperty(string propertyName, EDRMPropertyType edrmPropertyType)
        {
            string xmlPropertyName = Utilities.ToXMLTag(propertyName);
            int count = 1;
            while (true)
            {
                if (properties.ContainsKey(xmlPropertyName))
                {
                    EDRMPropertyDefinition propDef = properties[xmlPropertyName];
                    if (propDef.Name != propertyName)
                    {
                        count++;
                        xmlPropertyName = Utilities.ToXMLTag(propertyName) + "_" + count;
                        continue;
                    }
                    else if (propDef.DateType != edrmPropertyType)
                    {
                        LOGGER.Warn("Field " + propDef.Name + " was used with conflicting types: " + propDef.DateType.ToString() + " and " + edrmPropertyType.ToString());
                        // The same name used with two types keeps one definition, downgraded to
                        // Text.
                        propDef.DateType = EDRMPropertyType.Text;
                    }
                }
                else
                    properties.Add(xmlPropertyName, new EDRMPropertyDefinition() { Name = propertyName, DateType = edrmPropertyType });
                break;
            }
            return xmlPropertyName;
        }

        /// <summary>
        /// Writes the header row, with the same fixed columns and sorted property columns as each
        /// document row, then every batch's rows.
        /// </summary>
        internal void writeToConcordanceStream(TextWriter tw)
        {
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write("DOCID");
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write(CONCORDANCE_SEPARATOR);
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write("PARENT_DOCID");
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write(CONCORDANCE_SEPARATOR);
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write("GROUPID");
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write(CONCORDANCE_SEPARATOR);
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write("FOLDER");
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write(CONCORDANCE_SEPARATOR);
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write("ITEM_PATH");
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write(CONCORDANCE_SEPARATOR);
            tw.Write(CONCORDANCE_QUOTES);
            tw.Write("NAME");
            tw.Write(CONCORDANCE_QUOTES);
            foreach (string name in propertyNames)
            {
                tw.Write(CONCORDANCE_SEPARATOR);
                tw.Write(CONCORDANCE_QUOTES);
                tw.Write(name);
                tw.Write(CONCORDANCE_QUOTES);
            }
            tw.WriteLine();
            foreach (EDRMBatch b in Batches)
                b.WriteToConcordanceStream(tw, propertyNames);
        }

        /// <summary>
        /// Builds the EDRM root element with MajorVersion 1 and MinorVersion 2, a Fields element
        /// and one Batch element per batch.
        /// </summary>
        internal XmlDocument createXMLDoc(string description, string locale)
        {
            XmlDocument xmlDoc = new XmlDocument();
            XmlNode rootNode = xmlDoc.CreateElement("Root");
            XmlAttribute majorVersion = xmlDoc.CreateAttribute("MajorVersion");
            majorVersion.Value = "1";
            XmlAttribute minorVersion = xmlDoc.CreateAttribute("MinorVersion");
            minorVersion.Value = "2";
            XmlAttribute descriptionAttr = xmlDoc.CreateAttribute("Description");
            descriptionAttr.Value = description;
            XmlAttribute localeAttr = xmlDoc.CreateAttribute("Locale");
            localeAttr.Value = locale;
            rootNode.Attributes.Append(majorVersion);
            rootNode.Attributes.Append(minorVersion);
            rootNode.Attributes.Append(descriptionAttr);
            rootNode.Attributes.Append(localeAttr);
            xmlDoc.AppendChild(rootNode);

            XmlNode fields = xmlDoc.CreateElement("Fields");
            rootNode.AppendChild(fields);

            foreach (EDRMBatch batch in Batches)
            {
                XmlNode batchNode = xmlDoc.CreateElement("Batch");
                rootNode.AppendChild(batchNode);

                batch.BuildXML(xmlDoc, batchNode);
            }

            // Fields is filled only after every batch has been built, because AddProperty
            // registers tags while the documents are rendered; moving this loop earlier would
            // leave those fields out.
            foreach (KeyValuePair<string, EDRMPropertyDefinition> pair in properties)
            {
                XmlNode xmlFieldNode = xmlDoc.CreateElement("Field");

                XmlAttribute xmlDataType = xmlDoc.CreateAttribute("DataType");
                xmlDataType.Value = pair.Value.DateType.ToString();
                XmlAttribute xmlNameAttribute = xmlDoc.CreateAttribute("Key");
                xmlNameAttribute.Value = pair.Key;
                XmlAttribute xmlPropNameAttribute = xmlDoc.CreateAttribute("Name");
                xmlPropNameAttribute.Value = pair.Value.Name;

                xmlFieldNode.Attributes.Append(xmlDataType);
                xmlFieldNode.Attributes.Append(xmlNameAttribute);
                xmlFieldNode.Attributes.Append(xmlPropNameAttribute);

                fields.AppendChild(xmlFieldNode);
            }

            return xmlDoc;
        }

        /// <summary>
        /// The key is treated as a file path: a relative key is prefixed with "/", and the folder
        /// returned is the one for the file's containing directory, so "Mail/Inbox/a.msg" resolves
        /// the folder for "/Mail/Inbox".
        /// </summary>
        public EDRMFolder getEDRMFolder(string key)
        {
            if (!key.StartsWith("/") && !key.StartsWith(@"\"))
            {
                key = "/" + key;
            }

            ZlpDirectoryInfo d = new ZlpFileInfo(key).Directory;

            return getEDRMFolder(d);
        }

        /// <summary>
        /// Resolves recursively: a cache hit returns at once, otherwise the parent is resolved
        /// first so ancestors are created from the top down. A parent path longer than three
        /// characters, such as "C:\Mail" beneath "C:\Mail\Inbox", counts as a real parent; a drive
        /// root like "C:\" does not, so "C:\Mail" becomes a top-level folder.
        /// </summary>
        public EDRMFolder getEDRMFolder(ZlpDirectoryInfo di)
        {
            if (keyIdToFolder.ContainsKey(di.FullName.TrimEnd('/','\\')))
            {
                return keyIdToFolder[di.FullName.TrimEnd('/', '\\')];
            }

            ZlpDirectoryInfo diParent = di.Parent;
            if (diParent != null && diParent.FullName.Length > 3)
            {
                EDRMFolder parentFolder = getEDRMFolder(di.Parent);
                EDRMFolder currentFolder = new EDRMFolder();
                // When the full path contains a double quote, the name is taken as the last
                // segment after splitting on the platform separator rather than from di.Name.
                if (di.FullName.Contains("\""))
                {
                    string[] parts = di.FullName.Split(Path.DirectorySeparatorChar);
                    currentFolder.Name = parts[parts.Length - 1];
                }
                else
                {
                    currentFolder.Name = di.Name;
                }
                parentFolder.AddFolder(currentFolder);
                // Cached under the trimmed path so later lookups for the same directory return
                // this folder instead of creating a duplicate.
                keyIdToFolder.Add(di.FullName.TrimEnd('/', '\\'), currentFolder);
                return currentFolder;
            }
            else
            {
                EDRMFolder folder = new EDRMFolder();
                if (di.FullName.Contains("\""))
                {
                    string[] parts = di.FullName.Split(Path.DirectorySeparatorChar);
                    folder.Name = parts[parts.Length - 1];
                }
                else
                {
                    folder.Name = di.Name;
                }
                this.AddFolder(folder);
                keyIdToFolder.Add(di.FullName.TrimEnd('/', '\\'), folder);
                return folder;
            }
        }
    }
}
