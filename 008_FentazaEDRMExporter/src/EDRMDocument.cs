/*
 * Holds one exported item's metadata and native-file details, and renders it either as a
 * Concordance load-file row or as EDRM XML elements. A document becomes usable only after
 * EDRMFolder.AddDocument has set its edrmRoot, parentFolder, FilePath, unique DocID and hasNative.
 * Attachments go into a child folder named after DocID, which sits beside the document in the
 * parent folder; the Concordance path also recurses into it so children follow their parent. The
 * shared EDRMRoot supplies the Concordance ID counter, the already-written map and the XML
 * field-name registry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.IO;
using System.IO.Compression;
using log4net;
using ZetaLongPaths;
using System.Security.Cryptography;

namespace Fentaza.EDRMExporter
{
    public class EDRMDocument
    {
        private static readonly ILog LOGGER = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        public List<EDRMProperty> Properties { get; } = new List<EDRMProperty>();

        private string docId;
        /// <summary>
        /// Slashes are stripped because DocID becomes part of the zip entry path
        /// "Native/&lt;DocID&gt;&lt;ext&gt;" and the attachments folder name; for example "a/b\c"
        /// becomes "abc".
        /// </summary>
        public string DocID { get { return docId; } set { docId = value.Replace("\\", "").Replace("/", ""); } }

        internal string FilePath { get; set; }
        public string FileName { get; set; }
        public string FileExtension { get; set; }
        internal string FileMD5Hash { get; set; }

        internal string LocationURI { get; set; }

        public string Custodian { get; set; }

        /// <summary>
        /// Set only after the native stream has been fully copied into the archive; it decides
        /// whether ITEM_PATH is filled and whether a File element is written.
        /// </summary>
        internal bool hasNative = false;

        private EDRMFolder attachmentsFolder = null;
        internal EDRMFolder parentFolder = null;
        internal EDRMRoot edrmRoot = null;

        /// <summary>
        /// Creates the attachments folder once, named after DocID, and registers it as a sibling
        /// under the document's own folder so it inherits the root and a LocationURI; throws when
        /// the document has not yet been placed in a folder.
        /// </summary>
        public EDRMFolder GetAttachmentsFolder()
        {
            if (attachmentsFolder == null)
            {
                attachmentsFolder = new EDRMFolder();
                attachmentsFolder.Name = DocID;
                if (parentFolder == null)
                {
                    throw new Exception("Document must first be added to a folder before descendants can be added");
                }
                parentFolder.AddFolder(attachmentsFolder);
            }
            return attachmentsFolder;
        }

        /// <summary>
        /// Attachments pass through the folder's AddDocument, so they get unique IDs, zip entries
        /// and hashes exactly like top-level documents.
        /// </summary>
        public void AddDocument(EDRMDocument document, Stream nativeFileStream)
        {
            GetAttachmentsFolder();
            attachmentsFolder.AddDocument(document, nativeFileStream);
        }

        internal void WriteToConcordanceStream(TextWriter tw, SortedSet<string> propertyNames, string parentFolderName, string parentId = "", string groupId = "")
        {
            string myId = "";
            // The attachments folder is reached twice, from its owning document and again as a
            // subfolder of the same parent folder, so this check makes the second visit a no-op
            // and keeps each row written once, under its parent.
            if (edrmRoot.edrmDocIdToConcordanceDocId.ContainsKey(DocID))
                return;

            // Each new row takes the next number from the shared counter; with
            // lastConcordanceDocId at 41 the ID becomes "DOC-000000042", padded to nine digits.
            edrmRoot.lastConcordanceDocId++;

            myId = "DOC-" + edrmRoot.lastConcordanceDocId.ToString("D9");
            edrmRoot.edrmDocIdToConcordanceDocId.Add(DocID, myId);

            // An empty groupId marks a top-level document, which starts its own group; attachments
            // receive the parent's group and so share it.
            string myGroupId = groupId;
            if (groupId == "")
                myGroupId = myId;

            // Only the first non-empty value for each property name is kept; later duplicates and
            // empty values are dropped.
            Dictionary<string, string> allPropsDict = new Dictionary<string, string>();
            foreach (EDRMProperty p in Properties)
            {
                if (!allPropsDict.ContainsKey(p.Name) && p.Value != null && p.Value.Length > 0)
                    allPropsDict.Add(p.Name, p.Value);
            }

            // The six fixed cells follow the header order written by
            // EDRMRoot.writeToConcordanceStream: DOCID, PARENT_DOCID, GROUPID, FOLDER, ITEM_PATH,
            // NAME, each wrapped in the quote character and separated by the separator character.
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(myId);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(EDRMRoot.CONCORDANCE_SEPARATOR);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(parentId);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(EDRMRoot.CONCORDANCE_SEPARATOR);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(myGroupId);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(EDRMRoot.CONCORDANCE_SEPARATOR);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(parentFolderName);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(EDRMRoot.CONCORDANCE_SEPARATOR);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            // For FilePath "Native", DocID "DOC_2" and extension ".pdf" this yields
            // "Native\DOC_2.pdf"; without a native file the cell stays empty.
            if (hasNative)
                tw.Write(FilePath + "\\" + DocID + FileExtension);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(EDRMRoot.CONCORDANCE_SEPARATOR);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            tw.Write(FileName);
            tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            // One cell per tracked property name, in the root's sorted order and blank when this
            // document lacks the property, so every row has as many columns as the header.
            foreach (string name in propertyNames)
            {
                tw.Write(EDRMRoot.CONCORDANCE_SEPARATOR);
                tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
                if (allPropsDict.ContainsKey(name))
                {
                    tw.Write(allPropsDict[name]);
                }
                tw.Write(EDRMRoot.CONCORDANCE_QUOTES);
            }
            tw.WriteLine();

            if (attachmentsFolder != null)
            {
                // Attachments are written immediately after their parent, keeping the parent's
                // folder name, with this document's ID as their parent ID and the same group ID.
                attachmentsFolder.WriteToConcordanceStream(tw, propertyNames, parentFolderName, myId, myGroupId);
            }
        }

        /// <summary>
        /// Emits two Document elements: a reference carrying a DocId attribute under the folder
        /// element, and the full record carrying a DocID attribute under the batch's shared
        /// Documents element.
        /// </summary>
        internal void BuildXML(XmlDocument xmlDoc, XmlNode xmlDocumentsNode, XmlNode xmlParentFolderNode)
        {
            XmlNode xmlDocumentDecl = xmlDoc.CreateElement("Document");
            xmlParentFolderNode.AppendChild(xmlDocumentDecl);

            XmlAttribute docIdAttribute = xmlDoc.CreateAttribute("DocId");
            docIdAttribute.Value = DocID;
            xmlDocumentDecl.Attributes.Append(docIdAttribute);

            XmlNode xmlDocument = xmlDoc.CreateElement("Document");
            xmlDocumentsNode.AppendChild(xmlDocument);       

            docIdAttribute = xmlDoc.CreateAttribute("DocID");
            docIdAttribute.Value = DocID;
            xmlDocument.Attributes.Append(docIdAttribute);

            XmlNode fieldValuesNode = xmlDoc.CreateElement("FieldValues");
            xmlDocument.AppendChild(fieldValuesNode);
            foreach(EDRMProperty p in Properties)
            {
                // Whitespace-only values are skipped; AddProperty registers the field type and
                // returns the XML tag for this name, which may carry a numeric suffix when another
                // name maps to the same tag.
                if (p.Value != null && p.Value.Trim().Length > 0)
                {
                    string propXMLName = edrmRoot.AddProperty(p.Name, p.EDRMFieldType);
                    XmlNode propNode = xmlDoc.CreateElement(propXMLName);
                    propNode.InnerText = p.Value;
                    fieldValuesNode.AppendChild(propNode);
                }
            }

            XmlNode filesNode = xmlDoc.CreateElement("Files");
            xmlDocument.AppendChild(filesNode);

            // The File element and its MD5 hash exist only when a native was stored; FileName
            // matches the zip entry name built in EDRMFolder.AddDocument.
            if (hasNative)
            {
                XmlNode fileNode = xmlDoc.CreateElement("File");
                filesNode.AppendChild(fileNode);

                XmlAttribute fileTypeAttribute = xmlDoc.CreateAttribute("FileType");
                fileTypeAttribute.Value = "Native";
                fileNode.Attributes.Append(fileTypeAttribute);

                XmlNode externalFileNode = xmlDoc.CreateElement("ExternalFile");
                fileNode.AppendChild(externalFileNode);

                XmlAttribute fileNameAttribute = xmlDoc.CreateAttribute("FileName");
                fileNameAttribute.Value = DocID + FileExtension;
                externalFileNode.Attributes.Append(fileNameAttribute);

                XmlAttribute filePathAttribute = xmlDoc.CreateAttribute("FilePath");
                filePathAttribute.Value = FilePath;
                externalFileNode.Attributes.Append(filePathAttribute);

                XmlAttribute md5HashAttribute = xmlDoc.CreateAttribute("Hash");
                md5HashAttribute.Value = FileMD5Hash;
                externalFileNode.Attributes.Append(md5HashAttribute);

                XmlAttribute hashTypeAttribute = xmlDoc.CreateAttribute("HashType");
                hashTypeAttribute.Value = "MD5";
                externalFileNode.Attributes.Append(hashTypeAttribute);
            }

            XmlNode locationsNode = xmlDoc.CreateElement("Locations");
            xmlDocument.AppendChild(locationsNode);
            // Locations is always present, but a Location child only when a URI or custodian is
            // set.
            if (LocationURI != null || Custodian != null)
            {
                XmlNode locationNode = xmlDoc.CreateElement("Location");
                locationsNode.AppendChild(locationNode);

                if (LocationURI != null)
                {
                    XmlNode locationURINode = xmlDoc.CreateElement("LocationURI");
                    // Literal percent signs are escaped to "%25" so they are not read as the start
                    // of a percent-encoded sequence.
                    locationURINode.InnerText = LocationURI.Replace("%", "%25");
                    locationNode.AppendChild(locationURINode);
                }

                if (Custodian != null)
                {
                    XmlNode custodianNode = xmlDoc.CreateElement("Custodian");
                    custodianNode.InnerText = Custodian;
                    locationNode.AppendChild(custodianNode);
                }
            }
        }
    }
}
