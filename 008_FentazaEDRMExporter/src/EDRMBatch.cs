/*
 * Groups top-level folders into one batch and hands each folder the shared output targets for EDRM
 * XML or Concordance rows. Folders are keyed by Name, so adding two top-level folders with the
 * same name to one batch throws from Dictionary.Add.
 */
using System.Collections.Generic;
using System.Xml;
using System.IO;

namespace Fentaza.EDRMExporter
{
    public class EDRMBatch
    {
        internal Dictionary<string, EDRMFolder> Folders = new Dictionary<string, EDRMFolder>();

        internal void BuildXML(XmlDocument xmlDoc, XmlNode xmlBatchNode)
        {
            // Both containers are created once per batch and passed to every folder, so all full
            // document records collect under one Documents element while the folder hierarchy
            // builds separately under Folders.
            XmlNode xmlDocumentsNode = xmlDoc.CreateElement("Documents");
            xmlBatchNode.AppendChild(xmlDocumentsNode);

            XmlNode xmlFoldersNode = xmlDoc.CreateElement("Folders");
            xmlBatchNode.AppendChild(xmlFoldersNode);

            foreach (EDRMFolder folder in Folders.Values)
                folder.BuildXML(xmlDoc, xmlDocumentsNode, xmlFoldersNode);
        }

        internal void WriteToConcordanceStream(TextWriter tw, SortedSet<string> propertyNames)
        {
            foreach (EDRMFolder folder in Folders.Values)
                folder.WriteToConcordanceStream(tw, propertyNames);
        }

        internal void AddFolder(EDRMFolder folder)
        {
            Folders.Add(folder.Name, folder);
        }
    }
}
