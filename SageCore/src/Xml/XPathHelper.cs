using System;
using System.Xml;
using System.Xml.XPath;

namespace Sage.Xml
{
	/// <summary>
	/// Attribute access on the current node of an XPath iterator.
	/// </summary>
	public sealed class XPathHelper
	{
		private XPathHelper() {}

		/// <summary>
		/// The attribute's value; throws XmlException when the attribute is missing or empty.
		/// </summary>
		public static string GetRequiredAttribute(XPathNodeIterator iterator, string name)
		{
			string value = iterator.Current.GetAttribute(name, string.Empty);
			if (value.Length == 0)
			{
				throw new XmlException(string.Format("The element {0} needs the attribute {1}.", iterator.Current.Name, name));
			}
			return value;
		}

		public static bool AttributeExists(XPathNodeIterator iterator, string name)
		{
			return iterator.Current.Clone().MoveToAttribute(name, string.Empty);
		}
	}
}
