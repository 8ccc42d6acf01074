/*
 * A node in the export's folder tree that holds documents and subfolders, copies native files into
 * the shared zip archive while hashing them, and drives Concordance and XML output for its
 * subtree. A folder gets its edrmRoot and LocationURI from whichever parent adds it,
 * EDRMRoot.AddFolder or EDRMFolder.AddFolder, so it must be attached before documents or
 * subfolders are added to it. In both outputs a folder handles its own documents before recursing
 * into its subfolders.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;
using log4net;
using ZetaLongPaths;

namespace Fentaza.EDRMExporter
{
    public class EDRMFolder
    {
        private static readonly ILog LOGGER = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        internal List<EDRMDocument> Documents { get; } = new List<EDRMDocument>();
        internal List<EDRMFolder> Folders { get; } = new List<EDRMFolder>();
        public string Name { get; set; }
        internal EDRMRoot edrmRoot = null;

        internal string LocationURI { get; set; }

        /// <summary>
        /// The child's URI is this folder's URI plus this folder's Name; a top-level folder "Mail"
        /// with URI "" gives its children "Mail/".
        /// </summary>
        public void AddFolder(EDRMFolder folder)
        {
            folder.edrmRoot = edrmRoot;
            folder.LocationURI = LocationURI + Name + "/";
            Folders.Add(folder);
        }

        /// <summary>
        /// Property names are tracked before the try block, so they become Concordance columns even
        /// if storing the native later fails.
        /// </summary>
        public void AddDocument(EDRMDocument document, Stream nativeFileStream, string knownMd5 = null)
        {
            foreach (EDRMProperty docProp in document.Properties)
            {
                edrmRoot.TrackPropertyName(docProp.Name);
            }

            try
            {
                document.edrmRoot = edrmRoot;
                edrmRoot.documentCount++;
                // Counted before the ID is reserved; getUniqueDocID records the returned ID so no
                // later document can receive it.
                document.DocID = edrmRoot.getUniqueDocID(document.DocID);

                if (document.FileName == null || document.FileName.Length == 0)
                    document.FileName = "Untitled";

                // For a folder "Inbox" with URI "Mail/" and file "a.msg" the URI becomes
                // "Mail/Inbox/a.msg".
                document.LocationURI = LocationURI + Name + "/" + document.FileName;

                // FilePath is set even without a native file; it matches the "Native/" directory
                // inside the archive.
                document.FilePath = "Native";
                document.parentFolder = this;
                if (nativeFileStream != null)
                {
                    String packagePath = "Native/" + document.DocID + document.FileExtension;

                    LOGGER.Info("Package path: " + packagePath);

                    // Natives are stored without compression.
                    ZipArchiveEntry ze = edrmRoot.edrmZip.CreateEntry(packagePath, CompressionLevel.NoCompression);

                    MD5 md5 = MD5.Create();
                    SHA1Managed sha1 = new SHA1Managed();
                    SHA512Managed sha512 = new SHA512Managed();

                    List<Stream> toClose = new List<Stream>();

                    // Each wrapper writes through to the one created before it, so data flows MD5
                    // then SHA-1 then SHA-512 into the entry, hashed at every layer on the way;
                    // with a known MD5 the MD5 layer is skipped and both SHA layers are forced on.
                    Stream curStream = ze.Open();
                    toClose.Add(curStream);

                    if (edrmRoot.sha512Enabled || knownMd5 != null)
                    {
                        curStream = new CryptoStream(curStream, sha512, CryptoStreamMode.Write);
                        toClose.Add(curStream);
                    }

                    if (edrmRoot.sha1Enabled || knownMd5 != null)
                    {
                        curStream = new CryptoStream(curStream, sha1, CryptoStreamMode.Write);
                        toClose.Add(curStream);
                    }

                    if (knownMd5 == null)
                    {
                        curStream = new CryptoStream(curStream, md5, CryptoStreamMode.Write);
                        toClose.Add(curStream);
                    }

                    try
                    {
                        // The outermost stream is always a CryptoStream, the MD5 layer when
                        // knownMd5 is null and otherwise the forced SHA-1 layer, so the cast
                        // holds; FlushFinalBlock completes the transforms so the Hash values can
                        // be read.
                        nativeFileStream.CopyTo(curStream);
                        try
                        { //Inner streams may throw exceptions on flush
                            ((CryptoStream)curStream).FlushFinalBlock();
                        }
                        catch
                        {
                            curStream.Flush();
                        }

                        // With a supplied MD5, that value is stored as given and no MD5 is
                        // computed.
                        if (knownMd5 == null)
                            document.FileMD5Hash = Utilities.ToHexString(md5.Hash);
                        else
                            document.FileMD5Hash = knownMd5;

                        // SHA values are stored as ordinary document properties, so they reach the
                        // XML as fields.
                        if (edrmRoot.sha1Enabled || knownMd5 != null)
                            document.Properties.Add(new EDRMProperty() { Name = "SHA-1", Value = Utilities.ToHexString(sha1.Hash) });

                        if (edrmRoot.sha512Enabled || knownMd5 != null)
                            document.Properties.Add(new EDRMProperty() { Name = "SHA-512", Value = Utilities.ToHexString(sha512.Hash) });

                        // Reached only after a successful copy, so a failed copy leaves hasNative
                        // false.
                        document.hasNative = true;
                    }
                    finally
                    {
                        // Closed innermost first from the entry stream outward; errors are ignored
                        // so every stream and hash object is released.
                        foreach (Stream s in toClose)
                        {
                            try
                            {
                                s.Close();
                            }
                            catch (Exception){ }
                        }
                        md5.Dispose();
                        sha1.Dispose();
                        sha512.Dispose();
                    }
                }
                // The document joins the folder only if no exception was thrown; failures are
                // logged and passed to the caller.
                Documents.Add(document);
            }
            catch (Exception e)
            {
                LOGGER.Error(e);
                throw e;
            }
        }

        /// <summary>
        /// A top-level call passes "", so the folder uses its own Name, and that name then passes
        /// unchanged to every descendant; the FOLDER column therefore holds the top-level folder
        /// name for all rows beneath it.
        /// </summary>
        internal void WriteToConcordanceStream(TextWriter tw, SortedSet<string> propertyNames, string parentFolderName = "", string parentId = "", string groupId = "")
        {
            string myParentFolderName = parentFolderName;
            if (myParentFolderName.Length == 0)
                myParentFolderName = Name;
            foreach (EDRMDocument d in Documents)
            {
                d.WriteToConcordanceStream(tw, propertyNames, myParentFolderName, parentId, groupId);
            }
            foreach (EDRMFolder f in Folders)
            {
                // Subfolders inherit parentId and groupId; documents already written through their
                // parent document return early there.
                f.WriteToConcordanceStream(tw, propertyNames, myParentFolderName, parentId, groupId);
            }
        }

        /// <summary>
        /// FolderParentName is the immediate parent's Name, or "" for a top-level folder;
        /// subfolders nest inside this folder's element.
        /// </summary>
        internal void BuildXML(XmlDocument xmlDoc, XmlNode xmlDocumentsNode, XmlNode xmlParentFolderNode, string parentFolderName = "")
        {
            XmlNode xmlFolder = xmlDoc.CreateElement("Folder");
            xmlParentFolderNode.AppendChild(xmlFolder);

            XmlAttribute folderName = xmlDoc.CreateAttribute("FolderName");
            folderName.Value = Name;
            xmlFolder.Attributes.Append(folderName);

            XmlAttribute folderParentName = xmlDoc.CreateAttribute("FolderParentName");
            folderParentName.Value = parentFolderName;
            xmlFolder.Attributes.Append(folderParentName);

            foreach (EDRMDocument d in Documents)
            {
                d.BuildXML(xmlDoc, xmlDocumentsNode, xmlFolder);
            }
            foreach (EDRMFolder f in Folders)
            {
                f.BuildXML(xmlDoc, xmlDocumentsNode, xmlFolder, Name);
            }
        }
    }
}
