/*
 * Shape serialized by XmlSerializer into an image-metadata root whose properties element holds
 * property elements carrying key and value attributes; EDRMRoot.Close fills it only for the
 * Undefined format.
 */
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.IO.Compression;

namespace Fentaza.EDRMExporter
{
    [XmlRoot("image-metadata")]
    public class EDRMMetadata
    {
        [XmlArray("properties")]
        [XmlArrayItem("property")]
        public List<EDRMMetadataProperty> properties { get; set; }

        /// <summary>
        /// Initializing the list lets callers add entries without a null check.
        /// </summary>
        public EDRMMetadata()
        {
            properties = new List<EDRMMetadataProperty>();
        }
    }

    public class EDRMMetadataProperty
    {
        [XmlAttribute]
        public string key { get; set; }
        [XmlAttribute]
        public string value { get; set; }
    }
}
