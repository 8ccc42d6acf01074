using System;
using System.Globalization;
using System.Text;
using System.Xml;

namespace Fentaza.EDRMExporter
{
    public static class Utilities
    {
        /// <summary>Lower-case hex of a hash, two characters a byte.</summary>
        public static string ToHexString(byte[] bytes)
        {
            StringBuilder sb = new StringBuilder(bytes.Length * 2);
            foreach (byte b in bytes)
                sb.Append(b.ToString("x2"));
            return sb.ToString();
        }

        /// <summary>
        /// A field name made into an XML element name: characters not allowed in a name become
        /// "_", and a name that can't start an element gets a leading "_".
        /// </summary>
        public static string ToXMLTag(string name)
        {
            StringBuilder sb = new StringBuilder();
            foreach (char c in name ?? "")
                sb.Append(XmlConvert.IsNCNameChar(c) ? c : '_');
            if (sb.Length == 0 || !XmlConvert.IsStartNCNameChar(sb[0]))
                sb.Insert(0, '_');
            return sb.ToString();
        }

        /// <summary>The date as ISO 8601 with milliseconds and the UTC offset.</summary>
        public static string ToNormalizedDateString(DateTime date)
        {
            return date.ToString("yyyy-MM-dd'T'HH:mm:ss.fffzzz", CultureInfo.InvariantCulture);
        }
    }
}
