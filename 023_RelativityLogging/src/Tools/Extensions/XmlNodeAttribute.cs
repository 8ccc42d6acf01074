using System.Linq;
using System.Xml;

namespace Relativity.Logging.Tools.Extensions
{
	internal static class XmlNodeAttribute
	{
		/// <summary>
		/// Gets the attribute value from an xml node, case insensitive.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="attributeName"></param>
		/// <param name="required"></param>
		/// <returns></returns>
		public static string CaseInsensitiveAttributeValue(this XmlNode node, string attributeName, bool required = true)
		{
			// A missing node attribute, or a missing attribute, comes back as an empty string and
			// never as null.
			string retVal = string.Empty;
			//loop through XmlNode Attributes to find the value for the needed attribute - case insensitive
			if (node.Attributes != null)
			{
				// Takes the first name match, ignoring case, so when names differ only by case,
				// the one that comes first in the document wins.
				var attributeValue = node.Attributes.Cast<XmlAttribute>().FirstOrDefault(a => string.Compare(a.Name, attributeName, System.StringComparison.OrdinalIgnoreCase) == 0);
				if (attributeValue != null)
				{
					retVal = attributeValue.Value;
				}
			}

			//validate the value has data in it
			if (required && string.IsNullOrEmpty(retVal))
			{
				// Only reports the problem. The empty value is still returned, so callers must
				// handle it.
				InternalLogger.Write("Attribute \"" + attributeName +
												"\" was expected to have a value but did not. Verify the attribute exists and is spelt correctly.");
			}

			return retVal;
		}
	}
}
